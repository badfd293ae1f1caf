Option Strict On
Option Explicit On

Imports System

Partial Public Class FluxoCaixaFuturoScreen
    
    '''<summary>
    '''Tela_Rel_Fluxo_Caixa_Futuro Control.
    '''</summary>
    Friend WithEvents Tela_Rel_Fluxo_Caixa_Futuro As Global.S9_Telas.FluxoCaixaFuturoScreen
    
    '''<summary>
    '''Tela_Raiz Control.
    '''</summary>
    Friend WithEvents Tela_Raiz As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''Tela_Em_Si Control.
    '''</summary>
    Friend WithEvents Tela_Em_Si As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''Botoes_Controle_Tela Control.
    '''</summary>
    Friend WithEvents Botoes_Controle_Tela As Global.JaltaRioControls.JaltaRioCabecalho
    
    '''<summary>
    '''B_Ajuda_Rel_Fluxo_Caixa Control.
    '''</summary>
    Friend WithEvents B_Ajuda_Rel_Fluxo_Caixa As Global.JaltaRioControls.JaltaRioButton
    
    '''<summary>
    '''Text_Filial Control.
    '''</summary>
    Friend WithEvents Text_Filial As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Dtp_Inicio Control.
    '''</summary>
    Friend WithEvents Dtp_Inicio As Global.JaltaRioControls.JaltaRioDatePicker
    
    '''<summary>
    '''Dtp_Fim Control.
    '''</summary>
    Friend WithEvents Dtp_Fim As Global.JaltaRioControls.JaltaRioDatePicker
    
    '''<summary>
    '''Text_Saldo_Inicial Control.
    '''</summary>
    Friend WithEvents Text_Saldo_Inicial As Global.JaltaRioControls.JaltaRioTextBoxNumerico
    
    '''<summary>
    '''Btn_Pesquisa_Saldo_Inicial Control.
    '''</summary>
    Friend WithEvents Btn_Pesquisa_Saldo_Inicial As Global.JaltaRioControls.JaltaRioButton
    
    '''<summary>
    '''Text_Valor_Aproximado Control.
    '''</summary>
    Friend WithEvents Text_Valor_Aproximado As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Valor_Aproximado Control.
    '''</summary>
    Friend WithEvents Valor_Aproximado As Global.JaltaRioControls.JaltaRioTextBoxNumerico
    
    '''<summary>
    '''cbo_Tipo Control.
    '''</summary>
    Friend WithEvents cbo_Tipo As Global.JaltaRioControls.JaltaRioComboBox
    
    '''<summary>
    '''Check_Contas Control.
    '''</summary>
    Friend WithEvents Check_Contas As Global.JaltaRioControls.JaltaRioCheckBox
    
    '''<summary>
    '''Check_Cartoes Control.
    '''</summary>
    Friend WithEvents Check_Cartoes As Global.JaltaRioControls.JaltaRioCheckBox
    
    '''<summary>
    '''Check_Cheques Control.
    '''</summary>
    Friend WithEvents Check_Cheques As Global.JaltaRioControls.JaltaRioCheckBox
    
    '''<summary>
    '''Empresa_Trabalha_Sabados Control.
    '''</summary>
    Friend WithEvents Empresa_Trabalha_Sabados As Global.JaltaRioControls.JaltaRioCheckBox
    
    '''<summary>
    '''Empresa_Trabalha_Domingos Control.
    '''</summary>
    Friend WithEvents Empresa_Trabalha_Domingos As Global.JaltaRioControls.JaltaRioCheckBox
    
    '''<summary>
    '''Ocultar_Feriados Control.
    '''</summary>
    Friend WithEvents Ocultar_Feriados As Global.JaltaRioControls.JaltaRioCheckBox
    
    '''<summary>
    '''btnImprimir Control.
    '''</summary>
    Friend WithEvents btnImprimir As Global.JaltaRioControls.JaltaRioButton
End Class
