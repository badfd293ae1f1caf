Option Strict On
Option Explicit On


Partial Public Class Tela_Rel_Vendas_Diarias_Varias_Filiais
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    Friend WithEvents Tela_Raiz As Global.System.Windows.Controls.Grid
    Friend WithEvents Tela_Em_Si As Global.System.Windows.Controls.Grid
    Friend WithEvents Botoes_Controle_Tela As Global.JaltaRioControls.JaltaRioCabecalho
    Friend WithEvents Dtp_Inicial As Global.JaltaRioControls.JaltaRioDatePicker
    Friend WithEvents Dtp_Final As Global.JaltaRioControls.JaltaRioDatePicker
    Friend WithEvents Grid_Filiais As Global.System.Windows.Controls.Grid
    Friend WithEvents Borda_Acesso_Permitido As Global.System.Windows.Controls.Border
    Friend WithEvents Lista_Filiais As Global.JaltaRioControls.JaltaRioListBox
    Friend WithEvents B_Adicionar_Filial As Global.JaltaRioControls.JaltaRioButton
    Friend WithEvents B_Apagar_Filiais As Global.JaltaRioControls.JaltaRioButton
    Friend WithEvents btnImprimir As Global.JaltaRioControls.JaltaRioButton
End Class
