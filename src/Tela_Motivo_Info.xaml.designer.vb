Option Strict On
Option Explicit On



Partial Public Class Tela_Motivo_Info
    Inherits System.Windows.Controls.UserControl
    Implements System.Windows.Markup.IComponentConnector
    
    Friend WithEvents Grid_Raiz As System.Windows.Controls.Grid
    
    Friend WithEvents Tela_Em_Si As System.Windows.Controls.Grid
    
    Friend WithEvents Grid_Conteudo As System.Windows.Controls.Grid
    
    Friend WithEvents Conteudo_Em_Si As System.Windows.Controls.Grid
    
    Friend WithEvents Valor_Motivo_Retorno As Global.JaltaRioControls.JaltaRioComboBox
    
    Friend WithEvents Valor_Outro_Motivo As Global.JaltaRioControls.JaltaRioTextBox
    
    Friend WithEvents B_Gravar As Global.JaltaRioControls.JaltaRioButton_Gravar
    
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
        Dim resourceLocater As System.Uri = New System.Uri("/S9_Telas;component/movimentos/entrega/tela_motivo_info.xaml", System.UriKind.Relative)
        
        #ExternalSource("..\..\..\..\MOVIMENTOS\ENTREGA\Tela_Motivo_Info.xaml",0)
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
            Me.Grid_Raiz = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 2) Then
            Me.Tela_Em_Si = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 3) Then
            Me.Grid_Conteudo = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 4) Then
            Me.Conteudo_Em_Si = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 5) Then
            Me.Valor_Motivo_Retorno = CType(target,Global.JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 6) Then
            Me.Valor_Outro_Motivo = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 7) Then
            Me.B_Gravar = CType(target,Global.JaltaRioControls.JaltaRioButton_Gravar)
            Return
        End If
        If (connectionId = 8) Then
            Me.B_Voltar = CType(target,Global.JaltaRioControls.JaltaRioButton)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
