' Declares the controls of a dockable screen, derived from JaltaRioTela_Acoplavel, as Friend
' WithEvents fields so that methods with Handles clauses can receive their events. Handlers attach
' when an instance is assigned to a field, move to the new control when the field is reassigned,
' and detach when it is set to Nothing. Most fields are Border elements grouped by the NFe, NFCe
' and SAT prefixes; the rest are ComboBoxItem entries, JaltaRio combo boxes, two TextBlocks and
' one Button.
Partial Public Class Tela_Movimento_Layout_Saida_Mercado
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    ''' <summary>
    ''' These actions are typed as Border, which has no Click event, so a handler for them must use
    ''' mouse or touch events such as MouseLeftButtonUp instead.
    ''' </summary>
    Friend WithEvents B_NFe_Consultar As System.Windows.Controls.Border
    Friend WithEvents B_NFe_Cancelar As System.Windows.Controls.Border
    Friend WithEvents B_NFe_Danfe As System.Windows.Controls.Border
    Friend WithEvents B_NFe_Email As System.Windows.Controls.Border
    Friend WithEvents B_NFe_Carta_Correcao As System.Windows.Controls.Border
    Friend WithEvents B_NFe_Exportar_XML_Suporte As System.Windows.Controls.Border
    Friend WithEvents B_NFe_Exportar_XML_Distribuicao As System.Windows.Controls.Border
    Friend WithEvents B_NFe_Exportar_XML_Distribuicao_Cancelamento As System.Windows.Controls.Border
    Friend WithEvents B_NFe_Exportar_XML_Distribuicao_Carta_Correcao As System.Windows.Controls.Border
    ''' <summary>
    ''' Each ComboBoxItem here sits beside a Border of a similar name, but the fields hold separate
    ''' references: replacing one does not move handlers on the other.
    ''' </summary>
    Friend WithEvents Item_NFe_Complementar As System.Windows.Controls.ComboBoxItem
    Friend WithEvents B_NFe_Complementar As System.Windows.Controls.Border
    Friend WithEvents Item_NFe_Ajuste As System.Windows.Controls.ComboBoxItem
    Friend WithEvents Informacoes_Nota_Fiscal_Ajuste As System.Windows.Controls.Border
    ''' <summary>
    ''' Combo_NFCe, Combo_SAT, Combo_Copiar_Saida and Combo_Cupom_Fiscal use the JaltaRio combo
    ''' type, so only the events that type exposes can be handled.
    ''' </summary>
    Friend WithEvents Combo_NFCe As JaltaRioControls.JaltaRioComboBox
    Friend WithEvents B_NFCe As System.Windows.Controls.Border
    Friend WithEvents B_NFCe_Consultar As System.Windows.Controls.Border
    Friend WithEvents B_NFCe_Cancelar As System.Windows.Controls.Border
    Friend WithEvents B_NFCe_Exportar_XML_Suporte As System.Windows.Controls.Border
    Friend WithEvents B_NFCe_Exportar_XML_Distribuicao As System.Windows.Controls.Border
    Friend WithEvents B_NFCe_Exportar_XML_Distribuicao_Cancelamento As System.Windows.Controls.Border
    Friend WithEvents Item_Informacao_NFCE As System.Windows.Controls.ComboBoxItem
    Friend WithEvents Informacao_NFCE As System.Windows.Controls.Border
    Friend WithEvents Item_Danfe_NFCE As System.Windows.Controls.ComboBoxItem
    Friend WithEvents B_NFCe_Danfe As System.Windows.Controls.Border
    Friend WithEvents B_NFCe_Email As System.Windows.Controls.Border
    Friend WithEvents Combo_SAT As JaltaRioControls.JaltaRioComboBox
    Friend WithEvents B_SAT As System.Windows.Controls.Border
    Friend WithEvents B_SAT_Consultar As System.Windows.Controls.Border
    Friend WithEvents B_SAT_Cancelar As System.Windows.Controls.Border
    Friend WithEvents B_SAT_Exportar_XML_Suporte As System.Windows.Controls.Border
    Friend WithEvents B_SAT_Exportar_XML_Distribuicao As System.Windows.Controls.Border
    Friend WithEvents B_SAT_Exportar_XML_Distribuicao_Cancelamento As System.Windows.Controls.Border
    Friend WithEvents Item_Informacao_SAT As System.Windows.Controls.ComboBoxItem
    Friend WithEvents B_SAT_Dados_Cliente As System.Windows.Controls.Border
    Friend WithEvents Item_Danfe_SAT As System.Windows.Controls.ComboBoxItem
    Friend WithEvents B_SAT_Danfe As System.Windows.Controls.Border
    Friend WithEvents Item_Email_SAT As System.Windows.Controls.ComboBoxItem
    Friend WithEvents B_SAT_Email As System.Windows.Controls.Border
    Friend WithEvents Combo_Copiar_Saida As JaltaRioControls.JaltaRioComboBox
    Friend WithEvents Combo_Cupom_Fiscal As JaltaRioControls.JaltaRioComboBox
    ''' <summary>
    ''' Like the Borders, these TextBlocks have no Click event and take input through mouse events.
    ''' </summary>
    Friend WithEvents B_Cancelar_C_F As System.Windows.Controls.TextBlock
    Friend WithEvents B_Abrir_Gaveta As System.Windows.Controls.TextBlock
    ''' <summary>
    ''' B_Trocar_Operador is the only Button field, so it alone raises Click.
    ''' </summary>
    Friend WithEvents B_Trocar_Operador As System.Windows.Controls.Button

End Class
