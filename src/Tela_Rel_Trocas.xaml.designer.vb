Partial Public Class Tela_Rel_Trocas
    Inherits Global.JaltaRioControls.JaltaRioTela_Acoplavel
    Implements Global.System.Windows.Markup.IComponentConnector
    
    Private _contentLoaded As Boolean
    
    '''<summary>
    '''Tela_Raiz Property
    '''</summary>
    Friend WithEvents Tela_Raiz As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''Tela_Em_Si Property
    '''</summary>
    Friend WithEvents Tela_Em_Si As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''Botoes_Controle_Tela Property
    '''</summary>
    Friend WithEvents Botoes_Controle_Tela As Global.JaltaRioControls.JaltaRioCabecalho
    
    '''<summary>
    '''Conteudo Property
    '''</summary>
    Friend WithEvents Conteudo As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''Text_Filial Property
    '''</summary>
    Friend WithEvents Text_Filial As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Retorno_Busca_Filial Property
    '''</summary>
    Friend WithEvents Retorno_Busca_Filial As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Text_Cliente Property
    '''</summary>
    Friend WithEvents Text_Cliente As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Retorno_Busca_Cliente Property
    '''</summary>
    Friend WithEvents Retorno_Busca_Cliente As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Dtp_Inicial Property
    '''</summary>
    Friend WithEvents Dtp_Inicial As Global.JaltaRioControls.JaltaRioDatePicker
    
    '''<summary>
    '''Dtp_Final Property
    '''</summary>
    Friend WithEvents Dtp_Final As Global.JaltaRioControls.JaltaRioDatePicker
    
    '''<summary>
    '''btnImprimir Property
    '''</summary>
    Friend WithEvents btnImprimir As Global.JaltaRioControls.JaltaRioButton
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent() Implements Global.System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As Global.System.Uri = New Global.System.Uri("/S9_Telas;component/relatorios/movimento/relatorio%20de%20trocas/tela_rel_troca" & _ 
                "s.xaml", Global.System.UriKind.Relative)
        
        #ExternalSource("..\..\..\..\Relatorios\Movimento\Relatorio de Trocas\Tela_Rel_Trocas.xaml",31)
        Global.System.Windows.Application.LoadComponent(Me, resourceLocater)
        
        #End ExternalSource
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements Global.System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.Tela_Raiz = CType(target,Global.System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 2) Then
            Me.Tela_Em_Si = CType(target,Global.System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 3) Then
            Me.Botoes_Controle_Tela = CType(target,Global.JaltaRioControls.JaltaRioCabecalho)
            Return
        End If
        If (connectionId = 4) Then
            Me.Conteudo = CType(target,Global.System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 5) Then
            Me.Text_Filial = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 6) Then
            Me.Retorno_Busca_Filial = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 7) Then
            Me.Text_Cliente = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 8) Then
            Me.Retorno_Busca_Cliente = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 9) Then
            Me.Dtp_Inicial = CType(target,Global.JaltaRioControls.JaltaRioDatePicker)
            Return
        End If
        If (connectionId = 10) Then
            Me.Dtp_Final = CType(target,Global.JaltaRioControls.JaltaRioDatePicker)
            Return
        End If
        If (connectionId = 11) Then
            Me.btnImprimir = CType(target,Global.JaltaRioControls.JaltaRioButton)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
