Option Strict On
Option Explicit On

Imports System
Imports System.Diagnostics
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
Imports JaltaRioControls
Imports S9_Classe_Dados


'''<summary>
'''Tela_Mensagem_Cidade_Estado
'''</summary>
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Tela_Mensagem_Cidade_Estado
    Inherits System.Windows.Controls.UserControl
    Implements System.Windows.Markup.IComponentConnector
    
    
    #ExternalSource("..\..\..\..\Cadastros\Outros\Mensagem\Tela_Mensagem_Cidade_Estado.xaml",8)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Tela_Raiz As System.Windows.Controls.Grid
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\Cadastros\Outros\Mensagem\Tela_Mensagem_Cidade_Estado.xaml",13)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Tela_Em_Si As System.Windows.Controls.Grid
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\Cadastros\Outros\Mensagem\Tela_Mensagem_Cidade_Estado.xaml",14)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Botoes_Controle_Tela As JaltaRioControls.JaltaRioCabecalho
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\Cadastros\Outros\Mensagem\Tela_Mensagem_Cidade_Estado.xaml",17)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Cab_Nome As System.Windows.Controls.TextBlock
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\Cadastros\Outros\Mensagem\Tela_Mensagem_Cidade_Estado.xaml",22)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Busca_Lateral As JaltaRioControls.JaltaRioBuscaLateral
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\Cadastros\Outros\Mensagem\Tela_Mensagem_Cidade_Estado.xaml",34)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Filial_Busca As JaltaRioControls.JaltaRioTextBox
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\Cadastros\Outros\Mensagem\Tela_Mensagem_Cidade_Estado.xaml",37)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Filial_Nome_Busca As JaltaRioControls.JaltaRioTextBox
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\Cadastros\Outros\Mensagem\Tela_Mensagem_Cidade_Estado.xaml",40)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Tipo_Exibicao As JaltaRioControls.JaltaRioComboBox
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\Cadastros\Outros\Mensagem\Tela_Mensagem_Cidade_Estado.xaml",50)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Tipo_Mensagem As JaltaRioControls.JaltaRioComboBox
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\Cadastros\Outros\Mensagem\Tela_Mensagem_Cidade_Estado.xaml",58)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Estado As JaltaRioControls.JaltaRioComboBox
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\Cadastros\Outros\Mensagem\Tela_Mensagem_Cidade_Estado.xaml",65)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Cidade As JaltaRioControls.JaltaRioTextBox
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\Cadastros\Outros\Mensagem\Tela_Mensagem_Cidade_Estado.xaml",75)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Mensagem As JaltaRioControls.JaltaRioTextBox
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\Cadastros\Outros\Mensagem\Tela_Mensagem_Cidade_Estado.xaml",156)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents B_Gravar_Mensagem As JaltaRioControls.JaltaRioButton_Gravar
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\Cadastros\Outros\Mensagem\Tela_Mensagem_Cidade_Estado.xaml",163)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents B_Nova_Mensagem As JaltaRioControls.JaltaRioButton
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\Cadastros\Outros\Mensagem\Tela_Mensagem_Cidade_Estado.xaml",168)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents B_Voltar As JaltaRioControls.JaltaRioButton
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\Cadastros\Outros\Mensagem\Tela_Mensagem_Cidade_Estado.xaml",169)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents B_Apagar_Mensagem As JaltaRioControls.JaltaRioButton
    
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
        Dim resourceLocater As System.Uri = New System.Uri("/S9_Telas;component/cadastros/outros/mensagem/tela_mensagem_cidade_estado.xaml", System.UriKind.Relative)
        
        #ExternalSource("..\..\..\..\Cadastros\Outros\Mensagem\Tela_Mensagem_Cidade_Estado.xaml",1)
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
            Me.Cab_Nome = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 5) Then
            Me.Busca_Lateral = CType(target,JaltaRioControls.JaltaRioBuscaLateral)
            Return
        End If
        If (connectionId = 6) Then
            Me.Filial_Busca = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 7) Then
            Me.Filial_Nome_Busca = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 8) Then
            Me.Tipo_Exibicao = CType(target,JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 9) Then
            Me.Tipo_Mensagem = CType(target,JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 10) Then
            Me.Estado = CType(target,JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 11) Then
            Me.Cidade = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 12) Then
            Me.Mensagem = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 13) Then
            Me.B_Gravar_Mensagem = CType(target,JaltaRioControls.JaltaRioButton_Gravar)
            Return
        End If
        If (connectionId = 14) Then
            Me.B_Nova_Mensagem = CType(target,JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 15) Then
            Me.B_Voltar = CType(target,JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 16) Then
            Me.B_Apagar_Mensagem = CType(target,JaltaRioControls.JaltaRioButton)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
