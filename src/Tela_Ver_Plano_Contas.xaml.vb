' Window that shows the chart of accounts as a tree bound to a Classe_Ver_Plano_Contas controller,
' which the constructor creates, sets as DataContext and asks for an initial search. Once the
' window is built, the user can filter the tree by account name from the Buscar box. The zoom
' control can magnify the tree row that is selected. F1, F3 and Escape act as shortcuts. Two empty
' popup classes are also declared here; UC_Plano_Contas_Nivel3 uses the interest one as its help
' popup.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classes
Imports System.Windows.Media.Animation
Imports JaltaRioControls.Auxiliar_JaltaRioTreeView
Imports S9_Utilitarios_Dados.Arquivos_Ajuda
Imports System.Reflection

Public Class Tela_Ver_Plano_Contas
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region "Variaveis"
    ''' <summary>
    ''' Passed to Abrir_Ajuda when F1 is pressed to pick which help content opens.
    ''' </summary>
    Private _Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs = S9_Ambiente.Enumerador.Tela_Origem_Logs.Cadastros_Plano_Contas
    Private _Espera_Circular_Pesquisa As S9_Funcoes.Espera_Circular
    Private _Controlador As Classe_Ver_Plano_Contas
#End Region

#Region "Propriedades"
    Public ReadOnly Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs
        Get
            Return _Tela_Enum
        End Get
    End Property
    Public Property Controlador As Classe_Ver_Plano_Contas
        Get
            Return _Controlador
        End Get
        Set(value As Classe_Ver_Plano_Contas)
            _Controlador = value
        End Set
    End Property
    Public ReadOnly Property Tela_Pai As JaltaRioControls.JaltaRioTela_Acoplavel
        Get
            Return Me
        End Get
    End Property
#End Region

#Region "Construtor"
    Public Sub New()
        Me.Controlador = New Classe_Ver_Plano_Contas

        ' Esta chamada é exigida pelo Windows XAML Designer.
        Me.InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent(). 
        Me.DataContext = Controlador
        ' Runs after DataContext is assigned, so bindings already point at the controller when its
        ' results arrive.
        Controlador.Pesquisar("")
    End Sub
#End Region

#Region "Funcoes do Controle_Zoom"
    Private Sub Controle_Zoom_Preparando_Aproximar(ByRef e As JaltaRioControls.JaltaRioControleZoom_Aproximar_EventArgs) Handles Controle_Zoom.Preparando_Aproximar
        Dim TreeView_Selecionado As JaltaRioControls.JaltaRioTreeViewItem

        ' With no selection, Objeto_Aproximar stays unset and nothing is zoomed.
        If Me.TreeView_Plano_Contas.SelectedItem Is Nothing Then Exit Sub

        ' IndexOf only searches root items, so it gives -1 for a nested account; that index is
        ' used only when no parent is found below.
        Dim Indice_Item = Me.TreeView_Plano_Contas.Items.IndexOf(Me.TreeView_Plano_Contas.SelectedItem)
        ' Looks for the tree item whose children hold the selection; Nothing means the selection
        ' is a root item.
        Dim Filho_Pai = Localiza_TreeViewItem(Me.TreeView_Plano_Contas, Function(t) t.Items.Contains(Me.TreeView_Plano_Contas.SelectedItem))

        If Filho_Pai Is Nothing Then
            TreeView_Selecionado = Me.TreeView_Plano_Contas.ItemContainerGenerator.ContainerFromIndex(Indice_Item)
        Else
            TreeView_Selecionado = Filho_Pai.ItemContainerGenerator.ContainerFromItem(Me.TreeView_Plano_Contas.SelectedItem)
        End If

        ' A container can be Nothing when WPF has not generated one for that item, for example
        ' under a collapsed parent.
        If TreeView_Selecionado Is Nothing Then Exit Sub

        e.Objeto_Aproximar = TreeView_Selecionado
    End Sub
#End Region

#Region "Eventos dos Controles"

    Private Sub Buscar_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Buscar.Clicou_Lupa
        ' Reads the Nome property by reflection, so any item type that has it can be filtered.
        ' Items without Nome, or whose Nome is Nothing, are hidden. Both sides are uppercased, so
        ' typing "caixa" keeps an account named "Caixa Geral".
        Me.TreeView_Plano_Contas.Filtrar(Function(Plano)
                                             Dim Informacao As PropertyInfo = Plano.GetType.GetProperty("Nome")
                                             If Informacao Is Nothing Then Return False

                                             Dim Valor_Informacao As String = Informacao.GetValue(Plano, Nothing)
                                             If Valor_Informacao Is Nothing Then Return False

                                             Return Valor_Informacao.ToString.ToUpper.Contains(Me.Buscar.Text.ToUpper)
                                         End Function)
    End Sub
#End Region

#Region "Eventos da Tela"

    Private Sub Tela_Ver_Plano_Contas_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Set up front and cleared in Case Else, so only F1, F3 and Escape are consumed and every
        ' other key keeps routing.
        e.Handled = True

        Select Case e.Key
            Case Key.F1
                Abrir_Ajuda(Me.Tela_Enum)
            Case Key.F3
                Me.Buscar.Focus()
            Case Key.Escape
                Me.Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Tela_Ver_Plano_Contas_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.Buscar.Focus()

        ' In fiscal mode the dock/undock button is hidden.
        If S9_Ambiente.Ambiente.Fiscal.Geral.Executando_Fiscal Then Me.Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False
    End Sub

#End Region

End Class

Public Class Ajuda_Juros_Plano_Contas
    Inherits JaltaRioControls.JaltaRioPopup

End Class

Public Class Ajuda_Nao_Mostrar_Rel_Plano_Contas
    Inherits JaltaRioControls.JaltaRioPopup
End Class
