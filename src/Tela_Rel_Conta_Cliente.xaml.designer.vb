Partial Public Class Tela_Rel_Conta_Cliente
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    '''<summary>
    '''Controle Tela_Raiz.
    '''</summary>
    Friend WithEvents Tela_Raiz As Global.System.Windows.Controls.Grid

    '''<summary>
    '''Controle Tela_Em_Si.
    '''</summary>
    Friend WithEvents Tela_Em_Si As Global.System.Windows.Controls.Grid

    '''<summary>
    '''Controle Botoes_Controle_Tela.
    '''</summary>
    Friend WithEvents Botoes_Controle_Tela As Global.JaltaRioControls.JaltaRioCabecalho

    '''<summary>
    '''Controle Text_Filial.
    '''</summary>
    Friend WithEvents Text_Filial As Global.JaltaRioControls.JaltaRioTextBox

    '''<summary>
    '''Controle Text_Cliente.
    '''</summary>
    Friend WithEvents Text_Cliente As Global.JaltaRioControls.JaltaRioTextBox

    '''<summary>
    '''Controle Text_Classe_Cliente.
    '''</summary>
    Friend WithEvents Text_Classe_Cliente As Global.JaltaRioControls.JaltaRioTextBox

    '''<summary>
    '''Controle Text_Vendedor1.
    '''</summary>
    Friend WithEvents Text_Vendedor1 As Global.JaltaRioControls.JaltaRioTextBox

    '''<summary>
    '''Controle Text_Vendedor2.
    '''</summary>
    Friend WithEvents Text_Vendedor2 As Global.JaltaRioControls.JaltaRioTextBox

    '''<summary>
    '''Controle Dtp_Inicial.
    '''</summary>
    Friend WithEvents Dtp_Inicial As Global.JaltaRioControls.JaltaRioDatePicker

    '''<summary>
    '''Controle Dtp_Final.
    '''</summary>
    Friend WithEvents Dtp_Final As Global.JaltaRioControls.JaltaRioDatePicker

    '''<summary>
    '''Controle Chk_Quebra_Pagina.
    '''</summary>
    Friend WithEvents Chk_Quebra_Pagina As Global.JaltaRioControls.JaltaRioCheckBox

    '''<summary>
    '''Controle Cbo_Tipo.
    '''</summary>
    Friend WithEvents Cbo_Tipo As Global.JaltaRioControls.JaltaRioComboBox

    '''<summary>
    '''Controle Texto_Ordem.
    '''</summary>
    Friend WithEvents Texto_Ordem As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''Controle Cbo_Ordem.
    '''</summary>
    Friend WithEvents Cbo_Ordem As Global.JaltaRioControls.JaltaRioComboBox

    '''<summary>
    '''Controle Cbo_Ordem_Total_Cliente.
    '''</summary>
    Friend WithEvents Cbo_Ordem_Total_Cliente As Global.JaltaRioControls.JaltaRioComboBox

    '''<summary>
    '''Controle btnImprimir.
    '''</summary>
    Friend WithEvents btnImprimir As Global.JaltaRioControls.JaltaRioButton
End Class
