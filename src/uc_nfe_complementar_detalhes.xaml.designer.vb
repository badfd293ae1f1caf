Option Strict Off
Option Explicit On

Partial Public Class UC_NFe_Complementar_Detalhes
    Inherits System.Windows.Controls.UserControl
    
    '''<summary>
    '''Tela_Raiz Name Field
    '''</summary>
    Friend WithEvents Tela_Raiz As System.Windows.Controls.Grid
    
    '''<summary>
    '''Tela_Em_Si Name Field
    '''</summary>
    Friend WithEvents Tela_Em_Si As System.Windows.Controls.Grid
    
    '''<summary>
    '''Grid_Conteudo Name Field
    '''</summary>
    Friend WithEvents Grid_Conteudo As System.Windows.Controls.Grid
    
    '''<summary>
    '''Datagrid_Itens Name Field
    '''</summary>
    Friend WithEvents Datagrid_Itens As JaltaRioControls.JaltaRioDataGrid
    
    '''<summary>
    '''Grid_Menu_Impostos Name Field
    '''</summary>
    Friend WithEvents Grid_Menu_Impostos As System.Windows.Controls.Grid
    
    '''<summary>
    '''Slider_Menu Name Field
    '''</summary>
    Friend WithEvents Slider_Menu As JaltaRioControls.JaltaRioSlider
    
    '''<summary>
    '''Aba_Prod_Serv Name Field
    '''</summary>
    Friend WithEvents Aba_Prod_Serv As JaltaRioControls.JaltaRioSliderItem
    
    '''<summary>
    '''Aba_ICMS Name Field
    '''</summary>
    Friend WithEvents Aba_ICMS As JaltaRioControls.JaltaRioSliderItem
    
    '''<summary>
    '''Aba_IPI Name Field
    '''</summary>
    Friend WithEvents Aba_IPI As JaltaRioControls.JaltaRioSliderItem
    
    '''<summary>
    '''Aba_PIS_COFINS Name Field
    '''</summary>
    Friend WithEvents Aba_PIS_COFINS As JaltaRioControls.JaltaRioSliderItem
    
    '''<summary>
    '''Aba_Importacao Name Field
    '''</summary>
    Friend WithEvents Aba_Importacao As JaltaRioControls.JaltaRioSliderItem
    
    '''<summary>
    '''Aba_Outros Name Field
    '''</summary>
    Friend WithEvents Aba_Outros As JaltaRioControls.JaltaRioSliderItem
    
    '''<summary>
    '''Grid_Host Name Field
    '''</summary>
    Friend WithEvents Grid_Host As System.Windows.Controls.Grid
    
End Class
