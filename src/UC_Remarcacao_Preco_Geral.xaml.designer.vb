<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class UC_Remarcacao_Preco_Geral
    Inherits Global.System.Windows.Controls.UserControl
    Implements Global.System.Windows.Markup.IComponentConnector
'''<summary>
'''UC_Geral Name Field
'''</summary>
<Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
Friend WithEvents UC_Geral As Global.S9_Telas.UC_Remarcacao_Preco_Geral

'''<summary>
'''Nome_Configuracao Name Field
'''</summary>
<Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
Friend WithEvents Nome_Configuracao As Global.JaltaRioControls.JaltaRioTextBox

'''<summary>
'''Balao_Adicione_Remarcacao_Preco Name Field
'''</summary>
<Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
Friend WithEvents Balao_Adicione_Remarcacao_Preco As Global.System.Windows.Controls.Border

'''<summary>
'''Grid_Filtros Name Field
'''</summary>
<Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
Friend WithEvents Grid_Filtros As Global.JaltaRioControls.JaltaRioDataGrid

'''<summary>
'''PART_Adicionar Name Field
'''</summary>
<Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
Friend WithEvents PART_Adicionar As Global.JaltaRioControls.JaltaRioButton

'''<summary>
'''PART_Editar Name Field
'''</summary>
<Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
Friend WithEvents PART_Editar As Global.JaltaRioControls.JaltaRioButton

'''<summary>
'''PART_Remover Name Field
'''</summary>
<Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
Friend WithEvents PART_Remover As Global.JaltaRioControls.JaltaRioButton

'''<summary>
'''Remarcar_Direto Name Field
'''</summary>
<Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
Friend WithEvents Remarcar_Direto As Global.JaltaRioControls.JaltaRioCheckBox

Private _contentLoaded As Boolean

'''<summary>
'''InitializeComponent
'''</summary>
<Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
Public Sub InitializeComponent() Implements Global.System.Windows.Markup.IComponentConnector.InitializeComponent
    If _contentLoaded Then
        Return
    End If
    _contentLoaded = true
    Dim resourceLocater As Global.System.Uri = New Global.System.Uri("/S9_Telas;component/cadastros/precos/tela%20remarcacao%20preco/uc_remarcacao_pre"& _ 
            "co_geral.xaml", Global.System.UriKind.Relative)
    Global.System.Windows.Application.LoadComponent(Me, resourceLocater)
End Sub

'''<summary>
'''Connect
'''</summary>
<Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>  _
Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements Global.System.Windows.Markup.IComponentConnector.Connect
    If (connectionId = 1) Then
        Me.UC_Geral = CType(target,UC_Remarcacao_Preco_Geral)
        Return
    End If
    If (connectionId = 2) Then
        Me.Nome_Configuracao = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
        Return
    End If
    If (connectionId = 3) Then
        Me.Balao_Adicione_Remarcacao_Preco = CType(target,Global.System.Windows.Controls.Border)
        Return
    End If
    If (connectionId = 4) Then
        Me.Grid_Filtros = CType(target,Global.JaltaRioControls.JaltaRioDataGrid)
        Return
    End If
    If (connectionId = 5) Then
        Me.PART_Adicionar = CType(target,Global.JaltaRioControls.JaltaRioButton)
        Return
    End If
    If (connectionId = 6) Then
        Me.PART_Editar = CType(target,Global.JaltaRioControls.JaltaRioButton)
        Return
    End If
    If (connectionId = 7) Then
        Me.PART_Remover = CType(target,Global.JaltaRioControls.JaltaRioButton)
        Return
    End If
    If (connectionId = 8) Then
        Me.Remarcar_Direto = CType(target,Global.JaltaRioControls.JaltaRioCheckBox)
        Return
    End If
    Me._contentLoaded = true
End Sub

End Class
