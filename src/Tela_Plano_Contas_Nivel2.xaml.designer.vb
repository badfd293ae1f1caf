Partial Public Class Tela_Plano_Contas_Nivel2
    
    '''<summary>
    '''Tela_Raiz name field.
    '''</summary>
    
    Friend WithEvents Tela_Raiz As System.Windows.Controls.Grid
    
    '''<summary>
    '''Tela_Em_Si name field.
    '''</summary>
    
    Friend WithEvents Tela_Em_Si As System.Windows.Controls.Grid
    
    '''<summary>
    '''Botoes_Controle_Tela name field.
    '''</summary>
    
    Friend WithEvents Botoes_Controle_Tela As JaltaRioControls.JaltaRioCabecalho
    
    '''<summary>
    '''Cab_Nome name field.
    '''</summary>
    
    Friend WithEvents Cab_Nome As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Grid_Host name field.
    '''</summary>
    
    Friend WithEvents Grid_Host As System.Windows.Controls.Grid
    
    '''<summary>
    '''Grid_Abas name field.
    '''</summary>
    
    Friend WithEvents Grid_Abas As System.Windows.Controls.Grid
    
    '''<summary>
    '''Rec_Aba_Fixo name field.
    '''</summary>
    
    Friend WithEvents Rec_Aba_Fixo As System.Windows.Controls.Grid
    
    '''<summary>
    '''Rec_Fixo name field.
    '''</summary>
    
    Friend WithEvents Rec_Fixo As System.Windows.Shapes.Rectangle
    
    '''<summary>
    '''Busca_Lateral name field.
    '''</summary>
    
    Friend WithEvents Busca_Lateral As JaltaRioControls.JaltaRioBuscaLateral
    
    '''<summary>
    '''Grid_Conteudo name field.
    '''</summary>
    
    Friend WithEvents Grid_Conteudo As System.Windows.Controls.Grid
    
    '''<summary>
    '''Codigo name field.
    '''</summary>
    
    Friend WithEvents Codigo As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Nome name field.
    '''</summary>
    
    Friend WithEvents Nome As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Plano1 name field.
    '''</summary>
    
    Friend WithEvents Plano1 As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Plano1_Nome name field.
    '''</summary>
    
    Friend WithEvents Plano1_Nome As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''B_Gravar name field.
    '''</summary>
    
    Friend WithEvents B_Gravar As JaltaRioControls.JaltaRioButton_Gravar
    
    '''<summary>
    '''B_Novo name field.
    '''</summary>
    
    Friend WithEvents B_Novo As JaltaRioControls.JaltaRioButton
    
    '''<summary>
    '''B_Voltar name field.
    '''</summary>
    
    Friend WithEvents B_Voltar As JaltaRioControls.JaltaRioButton
    
    '''<summary>
    '''B_Apagar name field.
    '''</summary>
    
    Friend WithEvents B_Apagar As JaltaRioControls.JaltaRioButton
End Class
