Partial Public Class UC_Consignacao_Configuracoes_Opcoes
    Inherits System.Windows.Controls.UserControl
    
    '''<summary>
    '''Borda_Aviso_Opcoes_Permitidas control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Borda_Aviso_Opcoes_Permitidas As System.Windows.Controls.Border
    
    '''<summary>
    '''Check_Saldo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Check_Saldo As JaltaRioControls.JaltaRioCheckBox
    
    '''<summary>
    '''Check_Acerto control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Check_Acerto As JaltaRioControls.JaltaRioCheckBox
    
    '''<summary>
    '''Check_Devolucao control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Check_Devolucao As JaltaRioControls.JaltaRioCheckBox
    
    '''<summary>
    '''Borda_Aviso_Opcoes_Permitidas_Para_Acerto_Resumido control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Borda_Aviso_Opcoes_Permitidas_Para_Acerto_Resumido As System.Windows.Controls.Border
    
    '''<summary>
    '''Check_Leito_Dev_Saldo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Check_Leito_Dev_Saldo As JaltaRioControls.JaltaRioCheckBox
    
    '''<summary>
    '''Check_Leito_Dev_Venda control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Check_Leito_Dev_Venda As JaltaRioControls.JaltaRioCheckBox
    
    '''<summary>
    '''Check_Leito_Venda_Dev control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Check_Leito_Venda_Dev As JaltaRioControls.JaltaRioCheckBox
    
    '''<summary>
    '''Check_Leito_Venda_Saldo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Check_Leito_Venda_Saldo As JaltaRioControls.JaltaRioCheckBox
    
    '''<summary>
    '''Check_Leito_Saldo_Venda control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Check_Leito_Saldo_Venda As JaltaRioControls.JaltaRioCheckBox
    
    '''<summary>
    '''Check_Leito_Saldo_Dev control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Check_Leito_Saldo_Dev As JaltaRioControls.JaltaRioCheckBox
End Class
