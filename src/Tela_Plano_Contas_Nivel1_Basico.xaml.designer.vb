Partial Public Class Tela_Plano_Contas_Nivel1_Basico
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    Implements Global.System.Windows.Markup.IComponentConnector

    Friend WithEvents Tela_Raiz As Global.System.Windows.Controls.Grid

    Friend WithEvents Tela_Em_Si As Global.System.Windows.Controls.Grid

    Friend WithEvents Botoes_Controle_Tela As Global.JaltaRioControls.JaltaRioCabecalho

    Friend WithEvents Texto_Cabecalho As Global.System.Windows.Controls.StackPanel

    Friend WithEvents Cab_Nome As Global.System.Windows.Controls.TextBlock

    Friend WithEvents Border1 As Global.System.Windows.Controls.Border

    Friend WithEvents Grid_Conteudo As Global.System.Windows.Controls.Grid

    Friend WithEvents Grid_Dados As Global.System.Windows.Controls.Grid

    Friend WithEvents Codigo As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Nome As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Receita As Global.JaltaRioControls.JaltaRioRadioButton

    Friend WithEvents Despesa As Global.JaltaRioControls.JaltaRioRadioButton

    Friend WithEvents Grid_Abas As Global.System.Windows.Controls.Grid

    Friend WithEvents Rec_Aba_Inativo As Global.System.Windows.Controls.Grid

    Friend WithEvents Rec_Inativo As Global.System.Windows.Shapes.Rectangle

    Friend WithEvents Rec_Aba_Fixo As Global.System.Windows.Controls.Grid

    Friend WithEvents Rec_Fixo As Global.System.Windows.Shapes.Rectangle

    Friend WithEvents Grid_Expander_Cadastros As Global.System.Windows.Controls.Grid

    Friend WithEvents Expander_Cadastrados As Global.JaltaRioControls.JaltaRioExpander

    Friend WithEvents Filtro As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Borda_SubMenu As Global.System.Windows.Controls.Border

    Friend WithEvents Grid_Resultado_Busca As Global.System.Windows.Controls.Grid

    Friend WithEvents Grid_Pesquisa As Global.System.Windows.Controls.Grid

    Friend WithEvents Lista_Cadastrados As Global.JaltaRioControls.JaltaRioDataGrid

    Friend WithEvents B_Gravar As Global.JaltaRioControls.JaltaRioButton_Gravar

    Friend WithEvents B_Novo As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents B_Apagar As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents Total_Geral As Global.System.Windows.Controls.TextBlock

    Private _contentLoaded As Boolean

    '''<summary>
    '''InitializeComponent
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Public Sub InitializeComponent() Implements Global.System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Dim resourceLocater As System.Uri = New System.Uri("/S9_Telas;component/cadastros/financeiro/plano%20contas/cadastro%20basico/tela_plano_conta" & _
                "s_nivel1_basico.xaml", System.UriKind.Relative)

#If DEBUG Then
        System.Windows.Application.LoadComponent(Me, resourceLocater)
#Else
        System.Windows.Application.LoadComponent(Me, resourceLocater)
#End If
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"), _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"), _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")> _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements Global.System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.Tela_Raiz = CType(target, Global.System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 2) Then
            Me.Tela_Em_Si = CType(target, Global.System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 3) Then
            Me.Botoes_Controle_Tela = CType(target, Global.JaltaRioControls.JaltaRioCabecalho)
            Return
        End If
        If (connectionId = 4) Then
            Me.Texto_Cabecalho = CType(target, Global.System.Windows.Controls.StackPanel)
            Return
        End If
        If (connectionId = 5) Then
            Me.Cab_Nome = CType(target, Global.System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 6) Then
            Me.Border1 = CType(target, Global.System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 7) Then
            Me.Grid_Conteudo = CType(target, Global.System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 8) Then
            Me.Grid_Dados = CType(target, Global.System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 9) Then
            Me.Codigo = CType(target, Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 10) Then
            Me.Nome = CType(target, Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 11) Then
            Me.Receita = CType(target, Global.JaltaRioControls.JaltaRioRadioButton)
            Return
        End If
        If (connectionId = 12) Then
            Me.Despesa = CType(target, Global.JaltaRioControls.JaltaRioRadioButton)
            Return
        End If
        If (connectionId = 13) Then
            Me.Grid_Abas = CType(target, Global.System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 14) Then
            Me.Rec_Aba_Inativo = CType(target, Global.System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 15) Then
            Me.Rec_Inativo = CType(target, Global.System.Windows.Shapes.Rectangle)
            Return
        End If
        If (connectionId = 16) Then
            Me.Rec_Aba_Fixo = CType(target, Global.System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 17) Then
            Me.Rec_Fixo = CType(target, Global.System.Windows.Shapes.Rectangle)
            Return
        End If
        If (connectionId = 18) Then
            Me.Grid_Expander_Cadastros = CType(target, Global.System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 19) Then
            Me.Expander_Cadastrados = CType(target, Global.JaltaRioControls.JaltaRioExpander)
            Return
        End If
        If (connectionId = 20) Then
            Me.Filtro = CType(target, Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 21) Then
            Me.Borda_SubMenu = CType(target, Global.System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 22) Then
            Me.Grid_Resultado_Busca = CType(target, Global.System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 23) Then
            Me.Grid_Pesquisa = CType(target, Global.System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 24) Then
            Me.Lista_Cadastrados = CType(target, Global.JaltaRioControls.JaltaRioDataGrid)
            Return
        End If
        If (connectionId = 25) Then
            Me.B_Gravar = CType(target, Global.JaltaRioControls.JaltaRioButton_Gravar)
            Return
        End If
        If (connectionId = 26) Then
            Me.B_Novo = CType(target, Global.JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 27) Then
            Me.B_Apagar = CType(target, Global.JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 28) Then
            Me.Total_Geral = CType(target, Global.System.Windows.Controls.TextBlock)
            Return
        End If
        Me._contentLoaded = True
    End Sub
End Class
