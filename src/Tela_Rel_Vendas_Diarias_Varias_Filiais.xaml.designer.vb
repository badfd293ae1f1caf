Option Strict On
Option Explicit On


Partial Public Class Tela_Rel_Vendas_Diarias_Varias_Filiais
    Inherits IdealSoftControls.IdealSoftTela_Acoplavel

    Friend WithEvents Tela_Raiz As Global.System.Windows.Controls.Grid
    Friend WithEvents Tela_Em_Si As Global.System.Windows.Controls.Grid
    Friend WithEvents Botoes_Controle_Tela As Global.IdealSoftControls.IdealSoftCabecalho
    Friend WithEvents Dtp_Inicial As Global.IdealSoftControls.IdealSoftDatePicker
    Friend WithEvents Dtp_Final As Global.IdealSoftControls.IdealSoftDatePicker
    Friend WithEvents Grid_Filiais As Global.System.Windows.Controls.Grid
    Friend WithEvents Borda_Acesso_Permitido As Global.System.Windows.Controls.Border
    Friend WithEvents Lista_Filiais As Global.IdealSoftControls.IdealSoftListBox
    Friend WithEvents B_Adicionar_Filial As Global.IdealSoftControls.IdealSoftButton
    Friend WithEvents B_Apagar_Filiais As Global.IdealSoftControls.IdealSoftButton
    Friend WithEvents btnImprimir As Global.IdealSoftControls.IdealSoftButton
End Class
