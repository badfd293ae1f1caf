Partial Public Class UC_Rel_Markup_Cores
    
    '''<summary>
    '''Tela_Raiz name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Tela_Raiz As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''Tela_Em_Si name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Tela_Em_Si As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''chk_Cores name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents chk_Cores As Global.JaltaRioControls.JaltaRioCheckBox
    
    '''<summary>
    '''Text1 name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Text1 As Global.JaltaRioControls.JaltaRioTextBoxNumerico
    
    '''<summary>
    '''Selecionar1 name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Selecionar1 As Global.JaltaRioControls.JaltaRioButton
    
    '''<summary>
    '''Recebe_Text1 name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Recebe_Text1 As Global.JaltaRioControls.JaltaRioTextBoxNumerico
    
    '''<summary>
    '''Text2 name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Text2 As Global.JaltaRioControls.JaltaRioTextBoxNumerico
    
    '''<summary>
    '''Selecionar2 name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Selecionar2 As Global.JaltaRioControls.JaltaRioButton
    
    '''<summary>
    '''Recebe_Text2 name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Recebe_Text2 As Global.JaltaRioControls.JaltaRioTextBoxNumerico
    
    '''<summary>
    '''Text3 name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Text3 As Global.JaltaRioControls.JaltaRioTextBoxNumerico
    
    '''<summary>
    '''Selecionar3 name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Selecionar3 As Global.JaltaRioControls.JaltaRioButton
    
    '''<summary>
    '''Recebe_Text3 name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Recebe_Text3 As Global.JaltaRioControls.JaltaRioTextBoxNumerico
    
    '''<summary>
    '''Text4 name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Text4 As Global.JaltaRioControls.JaltaRioTextBoxNumerico
    
    '''<summary>
    '''Selecionar4 name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Selecionar4 As Global.JaltaRioControls.JaltaRioButton
    
    '''<summary>
    '''Recebe_Text4 name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Recebe_Text4 As Global.JaltaRioControls.JaltaRioTextBoxNumerico
    
    '''<summary>
    '''Selecionar5 name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Selecionar5 As Global.JaltaRioControls.JaltaRioButton
End Class
