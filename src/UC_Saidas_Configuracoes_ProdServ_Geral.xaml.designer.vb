Partial Public Class UC_Saidas_Configuracoes_ProdServ_Geral
    Inherits System.Windows.Controls.UserControl
    
    '''<summary>
    '''Tela_Em_Si_ProdServ_Geral control.
    '''</summary>
    Friend WithEvents Tela_Em_Si_ProdServ_Geral As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''Permite_Serv control.
    '''</summary>
    Friend WithEvents Permite_Serv As Global.JaltaRioControls.JaltaRioCheckBox
    
    '''<summary>
    '''Manter_Tecnico1 control.
    '''</summary>
    Friend WithEvents Manter_Tecnico1 As Global.JaltaRioControls.JaltaRioCheckBox
    
    '''<summary>
    '''Manter_Tecnico2 control.
    '''</summary>
    Friend WithEvents Manter_Tecnico2 As Global.JaltaRioControls.JaltaRioCheckBox
    
    '''<summary>
    '''StackPanel_Gravar_Prod_Log control.
    '''</summary>
    Friend WithEvents StackPanel_Gravar_Prod_Log As Global.System.Windows.Controls.Border
    
    '''<summary>
    '''Gravar_Prod_Log control.
    '''</summary>
    Friend WithEvents Gravar_Prod_Log As Global.JaltaRioControls.JaltaRioCheckBox
    
    '''<summary>
    '''Maximo_Linhas control.
    '''</summary>
    Friend WithEvents Maximo_Linhas As Global.JaltaRioControls.JaltaRioTextBoxNumerico
    
    '''<summary>
    '''Um_Por_Linha control.
    '''</summary>
    Friend WithEvents Um_Por_Linha As Global.JaltaRioControls.JaltaRioRadioButton
    
    '''<summary>
    '''Varios_Por_Linha control.
    '''</summary>
    Friend WithEvents Varios_Por_Linha As Global.JaltaRioControls.JaltaRioRadioButton
    
    '''<summary>
    '''Lote_Um_Por_Linha control.
    '''</summary>
    Friend WithEvents Lote_Um_Por_Linha As Global.JaltaRioControls.JaltaRioRadioButton
    
    '''<summary>
    '''Lote_Varios_Por_Linha control.
    '''</summary>
    Friend WithEvents Lote_Varios_Por_Linha As Global.JaltaRioControls.JaltaRioRadioButton
    
    '''<summary>
    '''Grid_Produtos_Sem_Carga_Tributaria control.
    '''</summary>
    Friend WithEvents Grid_Produtos_Sem_Carga_Tributaria As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''B_Exibir_Mensagem_Produtos_Sem_Carga_Tributaria control.
    '''</summary>
    Friend WithEvents B_Exibir_Mensagem_Produtos_Sem_Carga_Tributaria As Global.JaltaRioControls.JaltaRioButton
End Class
