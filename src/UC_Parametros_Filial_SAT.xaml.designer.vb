Partial Public Class UC_Parametros_Filial_SAT
    
    
    '''<summary>
    '''Combo_Regime_Especial_Tributacao control.
    '''</summary>
    Friend WithEvents Combo_Regime_Especial_Tributacao As Global.JaltaRioControls.JaltaRioComboBox
    
    '''<summary>
    '''Text_Assinatura_ACSAT control.
    '''</summary>
    Friend WithEvents Text_Assinatura_ACSAT As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''B_Carregar_Assinatura control.
    '''</summary>
    Friend WithEvents B_Carregar_Assinatura As Global.JaltaRioControls.JaltaRioButton
    
    '''<summary>
    '''Qtde_Copias control.
    '''</summary>
    Friend WithEvents Qtde_Copias As Global.JaltaRioControls.JaltaRioTextBoxNumerico
    
    '''<summary>
    '''Layout_Saida control.
    '''</summary>
    Friend WithEvents Layout_Saida As Global.JaltaRioControls.JaltaRioComboBox
    
    '''<summary>
    '''Logotipo_Extrato control.
    '''</summary>
    Friend WithEvents Logotipo_Extrato As Global.JaltaRioControls.JaltaRioComboBox
    
    '''<summary>
    '''Texto_Observacao_SAT control.
    '''</summary>
    Friend WithEvents Texto_Observacao_SAT As Global.JaltaRioControls.JaltaRioTextBox
End Class
