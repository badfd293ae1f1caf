Partial Public Class UC_Saidas_Configuracoes_ProdServ_Precos
    Inherits System.Windows.Controls.UserControl
    
    '''<summary>
    '''Border_Permite_Alterar_Tab_Prod_Digitados control.
    '''</summary>
    Friend WithEvents Border_Permite_Alterar_Tab_Prod_Digitados As Global.System.Windows.Controls.Border
    
    '''<summary>
    '''Permite_Alterar_Tab_Prod_Digitados control.
    '''</summary>
    Friend WithEvents Permite_Alterar_Tab_Prod_Digitados As Global.JaltaRioControls.JaltaRioCheckBox
    
    '''<summary>
    '''Mostra_Preco_Custo control.
    '''</summary>
    Friend WithEvents Mostra_Preco_Custo As Global.JaltaRioControls.JaltaRioCheckBox
    
    '''<summary>
    '''Mostra_Preco_Custo_Medio control.
    '''</summary>
    Friend WithEvents Mostra_Preco_Custo_Medio As Global.JaltaRioControls.JaltaRioCheckBox
    
    '''<summary>
    '''Border_Permite_Preco_Zero control.
    '''</summary>
    Friend WithEvents Border_Permite_Preco_Zero As Global.System.Windows.Controls.Border
    
    '''<summary>
    '''Permite_Preco_Zero control.
    '''</summary>
    Friend WithEvents Permite_Preco_Zero As Global.JaltaRioControls.JaltaRioCheckBox
    
    '''<summary>
    '''Permite_Alterar_Preco_Un_Prod control.
    '''</summary>
    Friend WithEvents Permite_Alterar_Preco_Un_Prod As Global.JaltaRioControls.JaltaRioCheckBox
    
    '''<summary>
    '''Permite_Alterar_Preco_Un_Serv control.
    '''</summary>
    Friend WithEvents Permite_Alterar_Preco_Un_Serv As Global.JaltaRioControls.JaltaRioCheckBox
    
    '''<summary>
    '''Border_Permite_Ctrl_A control.
    '''</summary>
    Friend WithEvents Border_Permite_Ctrl_A As Global.System.Windows.Controls.Border
    
    '''<summary>
    '''Permite_Ctrl_A control.
    '''</summary>
    Friend WithEvents Permite_Ctrl_A As Global.JaltaRioControls.JaltaRioCheckBox
End Class
