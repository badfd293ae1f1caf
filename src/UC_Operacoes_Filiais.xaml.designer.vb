Partial Public Class UC_Operacoes_Filiais
    Inherits System.Windows.Controls.UserControl
    Implements System.Windows.Markup.IComponentConnector
    
    
    #ExternalSource("..\..\..\..\Configuracoes\Operacoes\Entrada Saida\UC_Operacoes_Filiais.xaml",34)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents MoveTransform As System.Windows.Media.TranslateTransform
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\Configuracoes\Operacoes\Entrada Saida\UC_Operacoes_Filiais.xaml",67)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Tela_Em_Si As System.Windows.Controls.Grid
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\Configuracoes\Operacoes\Entrada Saida\UC_Operacoes_Filiais.xaml",84)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Borda_Filiais As System.Windows.Controls.Border
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\Configuracoes\Operacoes\Entrada Saida\UC_Operacoes_Filiais.xaml",94)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Filiais_Permitidas As JaltaRioControls.JaltaRioCheckBox
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\Configuracoes\Operacoes\Entrada Saida\UC_Operacoes_Filiais.xaml",102)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Grid_Filiais As System.Windows.Controls.Grid
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\Configuracoes\Operacoes\Entrada Saida\UC_Operacoes_Filiais.xaml",136)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Lista_Permitido As JaltaRioControls.JaltaRioListBox
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\Configuracoes\Operacoes\Entrada Saida\UC_Operacoes_Filiais.xaml",140)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents B_Adicionar_Filial As JaltaRioControls.JaltaRioButton
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\Configuracoes\Operacoes\Entrada Saida\UC_Operacoes_Filiais.xaml",148)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents B_Apagar_Filial As JaltaRioControls.JaltaRioButton
    
    #End ExternalSource
    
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
        Dim resourceLocater As System.Uri = New System.Uri("/S9_Telas;component/configuracoes/operacoes/entrada%20saida/uc_operacoes_filiais.x"& _ 
                "aml", System.UriKind.Relative)
        
        #ExternalSource("..\..\..\..\Configuracoes\Operacoes\Entrada Saida\UC_Operacoes_Filiais.xaml",1)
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
            Me.MoveTransform = CType(target,System.Windows.Media.TranslateTransform)
            Return
        End If
        If (connectionId = 2) Then
            Me.Tela_Em_Si = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 3) Then
            Me.Borda_Filiais = CType(target,System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 4) Then
            Me.Filiais_Permitidas = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 5) Then
            Me.Grid_Filiais = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 6) Then
            Me.Lista_Permitido = CType(target,JaltaRioControls.JaltaRioListBox)
            Return
        End If
        If (connectionId = 7) Then
            Me.B_Adicionar_Filial = CType(target,JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 8) Then
            Me.B_Apagar_Filial = CType(target,JaltaRioControls.JaltaRioButton)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
