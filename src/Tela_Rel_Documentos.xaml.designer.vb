Imports System.Windows
Imports System.Windows.Automation
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Ink
Imports System.Windows.Markup
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Effects
Imports System.Windows.Media.Media3D
Imports System.Windows.Media.TextFormatting
Imports System.Windows.Shell


'''<summary>
'''Tela_Rel_Documentos
'''</summary>
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Tela_Rel_Documentos
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    Implements System.Windows.Markup.IComponentConnector
    
    
    #ExternalSource("..\..\..\..\Relatorios\Escritorio\Tela_Rel_Documentos.xaml",47)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Tela_Raiz As System.Windows.Controls.Grid
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\Relatorios\Escritorio\Tela_Rel_Documentos.xaml",51)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Tela_Em_Si As System.Windows.Controls.Grid
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\Relatorios\Escritorio\Tela_Rel_Documentos.xaml",53)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Botoes_Controle_Tela As JaltaRioControls.JaltaRioCabecalho
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\Relatorios\Escritorio\Tela_Rel_Documentos.xaml",54)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents cboTipoDocumentos As JaltaRioControls.JaltaRioComboBox
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\Relatorios\Escritorio\Tela_Rel_Documentos.xaml",55)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents cboClasseDocumento As JaltaRioControls.JaltaRioComboBox
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\Relatorios\Escritorio\Tela_Rel_Documentos.xaml",57)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents cboAcessoDocumento As JaltaRioControls.JaltaRioComboBox
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\Relatorios\Escritorio\Tela_Rel_Documentos.xaml",58)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents cboLayoutDocumento As JaltaRioControls.JaltaRioComboBox
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\Relatorios\Escritorio\Tela_Rel_Documentos.xaml",59)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents btnImprimir As JaltaRioControls.JaltaRioButton
    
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
        Dim resourceLocater As System.Uri = New System.Uri("/S9_Telas;component/relatorios/escritorio/tela_rel_documentos.xaml", System.UriKind.Relative)
        
        #ExternalSource("..\..\..\..\Relatorios\Escritorio\Tela_Rel_Documentos.xaml",1)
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
            Me.Tela_Em_Si = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 3) Then
            Me.Botoes_Controle_Tela = CType(target,JaltaRioControls.JaltaRioCabecalho)
            Return
        End If
        If (connectionId = 4) Then
            Me.cboTipoDocumentos = CType(target,JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 5) Then
            Me.cboClasseDocumento = CType(target,JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 6) Then
            Me.cboAcessoDocumento = CType(target,JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 7) Then
            Me.cboLayoutDocumento = CType(target,JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 8) Then
            Me.btnImprimir = CType(target,JaltaRioControls.JaltaRioButton)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
