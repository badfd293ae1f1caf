<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>  _
Partial Public Class Ajuda_Terceiros_Conta_Consumo
    Inherits Global.JaltaRioControls.JaltaRioPopup
    Implements Global.System.Windows.Markup.IComponentConnector
    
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
        Dim resourceLocater As Global.System.Uri = New Global.System.Uri("/S9_Telas;component/movimentos/contas%20de%20consumo/telas%20de%20ajuda/ajuda_ter"& _ 
                "ceiros_conta_consumo.xaml", Global.System.UriKind.Relative)
        
        Global.System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>  _
    Sub System_Windows_Markup_IComponentConnector_Connect(ByVal connectionId As Integer, ByVal target As Object) Implements Global.System.Windows.Markup.IComponentConnector.Connect
        Me._contentLoaded = true
    End Sub
End Class
