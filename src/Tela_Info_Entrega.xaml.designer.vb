Option Strict On
Option Explicit On



Partial Public Class Tela_Info_Entrega
    Inherits System.Windows.Controls.UserControl
    Implements System.Windows.Markup.IComponentConnector
    
    Friend WithEvents Tela_Raiz As System.Windows.Controls.Grid
    
    Friend WithEvents Tela_em_Si As System.Windows.Controls.Grid
    
    Friend WithEvents Cabecalho_Motivo_Info_Entrega As Global.JaltaRioControls.JaltaRioCabecalho
    
    Friend WithEvents DataGrid_Entregas_Anteriores As Global.JaltaRioControls.JaltaRioDataGrid
    
    Friend WithEvents B_Voltar As Global.JaltaRioControls.JaltaRioButton
    
    Private _contentLoaded As Boolean
    
    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/S9_Telas;component/movimentos/entrega/tela_info_entrega.xaml", System.UriKind.Relative)
        
        #ExternalSource("..\..\..\..\MOVIMENTOS\ENTREGA\Tela_Info_Entrega.xaml",0)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
        
        #End ExternalSource
    End Sub
    
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")>  _
    Sub System_Windows_Markup_IComponentConnector_Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.Tela_Raiz = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 2) Then
            Me.Tela_em_Si = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 3) Then
            Me.Cabecalho_Motivo_Info_Entrega = CType(target,Global.JaltaRioControls.JaltaRioCabecalho)
            Return
        End If
        If (connectionId = 4) Then
            Me.DataGrid_Entregas_Anteriores = CType(target,Global.JaltaRioControls.JaltaRioDataGrid)
            Return
        End If
        If (connectionId = 5) Then
            Me.B_Voltar = CType(target,Global.JaltaRioControls.JaltaRioButton)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
