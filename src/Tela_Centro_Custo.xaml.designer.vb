<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>  _
Partial Public Class CostCenterScreen
    Inherits System.Windows.Controls.UserControl
    Implements System.Windows.Markup.IComponentConnector
    
    
    #ExternalSource("..\..\..\..\..\Cadastros\Financeiro\Centro Custo\Tela_Centro_Custo.xaml",1)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Tela_Centro_Custo As S9_Telas.CostCenterScreen
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\..\Cadastros\Financeiro\Centro Custo\Tela_Centro_Custo.xaml",9)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Tela_Raiz As System.Windows.Controls.Grid
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\..\Cadastros\Financeiro\Centro Custo\Tela_Centro_Custo.xaml",10)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Tela_Em_Si As System.Windows.Controls.Grid
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\..\Cadastros\Financeiro\Centro Custo\Tela_Centro_Custo.xaml",14)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Botoes_Controle_Tela As JaltaRioControls.JaltaRioCabecalho
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\..\Cadastros\Financeiro\Centro Custo\Tela_Centro_Custo.xaml",20)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Cab_Nome As System.Windows.Controls.TextBlock
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\..\Cadastros\Financeiro\Centro Custo\Tela_Centro_Custo.xaml",34)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Borda_Externa As System.Windows.Controls.Border
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\..\Cadastros\Financeiro\Centro Custo\Tela_Centro_Custo.xaml",39)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Grid_Host As System.Windows.Controls.Grid
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\..\Cadastros\Financeiro\Centro Custo\Tela_Centro_Custo.xaml",41)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Faixa_Rectangle As System.Windows.Shapes.Rectangle
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\..\Cadastros\Financeiro\Centro Custo\Tela_Centro_Custo.xaml",44)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Grid_Abas As System.Windows.Controls.Grid
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\..\Cadastros\Financeiro\Centro Custo\Tela_Centro_Custo.xaml",48)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Rec_Aba_Inativo As System.Windows.Controls.Grid
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\..\Cadastros\Financeiro\Centro Custo\Tela_Centro_Custo.xaml",51)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Rec_Inativo As System.Windows.Shapes.Rectangle
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\..\Cadastros\Financeiro\Centro Custo\Tela_Centro_Custo.xaml",55)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Busca_Lateral As JaltaRioControls.JaltaRioBuscaLateral
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\..\Cadastros\Financeiro\Centro Custo\Tela_Centro_Custo.xaml",59)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Codigo As JaltaRioControls.JaltaRioTextBox
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\..\Cadastros\Financeiro\Centro Custo\Tela_Centro_Custo.xaml",60)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Nome As JaltaRioControls.JaltaRioTextBox
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\..\Cadastros\Financeiro\Centro Custo\Tela_Centro_Custo.xaml",63)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Inativo As JaltaRioControls.JaltaRioCheckBox
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\..\Cadastros\Financeiro\Centro Custo\Tela_Centro_Custo.xaml",71)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Grid_Lista_Botoes As System.Windows.Controls.Grid
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\..\Cadastros\Financeiro\Centro Custo\Tela_Centro_Custo.xaml",73)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Lista_Divisao_Custos_Departamento As JaltaRioControls.JaltaRioDataGrid
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\..\Cadastros\Financeiro\Centro Custo\Tela_Centro_Custo.xaml",84)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents B_Adicionar_Divisao As JaltaRioControls.JaltaRioButton
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\..\Cadastros\Financeiro\Centro Custo\Tela_Centro_Custo.xaml",85)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents B_Apagar_Divisao As JaltaRioControls.JaltaRioButton
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\..\Cadastros\Financeiro\Centro Custo\Tela_Centro_Custo.xaml",87)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents TextBlock_Total As System.Windows.Controls.TextBlock
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\..\Cadastros\Financeiro\Centro Custo\Tela_Centro_Custo.xaml",89)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents B_Gravar As JaltaRioControls.JaltaRioButton_Gravar
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\..\Cadastros\Financeiro\Centro Custo\Tela_Centro_Custo.xaml",90)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents B_Novo As JaltaRioControls.JaltaRioButton
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\..\Cadastros\Financeiro\Centro Custo\Tela_Centro_Custo.xaml",91)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents B_Voltar As JaltaRioControls.JaltaRioButton
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\..\Cadastros\Financeiro\Centro Custo\Tela_Centro_Custo.xaml",92)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents B_Voltar2 As JaltaRioControls.JaltaRioButton
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\..\..\Cadastros\Financeiro\Centro Custo\Tela_Centro_Custo.xaml",93)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents B_Apagar As JaltaRioControls.JaltaRioButton
    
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
        Dim resourceLocater As System.Uri = New System.Uri("/S9_Telas;component/cadastros/financeiro/centro%20custo/tela_centro_custo.xaml", System.UriKind.Relative)
        
        #ExternalSource("..\..\..\..\..\Cadastros\Financeiro\Centro Custo\Tela_Centro_Custo.xaml",1)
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
            Me.Tela_Centro_Custo = CType(target,S9_Telas.CostCenterScreen)
            Return
        End If
        If (connectionId = 2) Then
            Me.Tela_Raiz = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 3) Then
            Me.Tela_Em_Si = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 4) Then
            Me.Botoes_Controle_Tela = CType(target,JaltaRioControls.JaltaRioCabecalho)
            Return
        End If
        If (connectionId = 5) Then
            Me.Cab_Nome = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 6) Then
            Me.Borda_Externa = CType(target,System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 7) Then
            Me.Grid_Host = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 8) Then
            Me.Faixa_Rectangle = CType(target,System.Windows.Shapes.Rectangle)
            Return
        End If
        If (connectionId = 9) Then
            Me.Grid_Abas = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 10) Then
            Me.Rec_Aba_Inativo = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 11) Then
            Me.Rec_Inativo = CType(target,System.Windows.Shapes.Rectangle)
            Return
        End If
        If (connectionId = 12) Then
            Me.Busca_Lateral = CType(target,JaltaRioControls.JaltaRioBuscaLateral)
            Return
        End If
        If (connectionId = 13) Then
            Me.Codigo = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 14) Then
            Me.Nome = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 15) Then
            Me.Inativo = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 16) Then
            Me.Grid_Lista_Botoes = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 17) Then
            Me.Lista_Divisao_Custos_Departamento = CType(target,JaltaRioControls.JaltaRioDataGrid)
            Return
        End If
        If (connectionId = 18) Then
            Me.B_Adicionar_Divisao = CType(target,JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 19) Then
            Me.B_Apagar_Divisao = CType(target,JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 20) Then
            Me.TextBlock_Total = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 21) Then
            Me.B_Gravar = CType(target,JaltaRioControls.JaltaRioButton_Gravar)
            Return
        End If
        If (connectionId = 22) Then
            Me.B_Novo = CType(target,JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 23) Then
            Me.B_Voltar = CType(target,JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 24) Then
            Me.B_Voltar2 = CType(target,JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 25) Then
            Me.B_Apagar = CType(target,JaltaRioControls.JaltaRioButton)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
