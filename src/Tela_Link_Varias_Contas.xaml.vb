' Shows a WPF screen bound to a Classe_Link_Varias_Contas controller, built from an order number
' or an account list; Escape or the back button fades the screen out and raises Fechou_Tela, and a
' column button in a list row opens that row's account screen inside the caller's grid.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Classes
Imports JaltaRio_Funcoes
Imports S9_Funcoes
Public Class Tela_Link_Varias_Contas
#Region "Variáveis"
    Private _Controlador As Classe_Link_Varias_Contas
    Private _Ordem As Integer
#End Region
    Public Event Fechou_Tela()
    ''' <summary>
    ''' The caller's grid, kept only so that the detail screen can be opened inside it.
    ''' </summary>
    Private _Grid_Pai As Grid

    Public Sub New(Ordem As Integer, Grid_Pai As Grid, Utilizando_Ordem_Pai As Boolean)

        ' This call is required by the designer.
        InitializeComponent()
        _Grid_Pai = Grid_Pai
        ' Add any initialization after the InitializeComponent() call.
        _Controlador = New Classe_Link_Varias_Contas(Ordem, Utilizando_Ordem_Pai)

        Me.DataContext = _Controlador
    End Sub

    Public Sub New(ByVal Lista As IList(Of S9_Classe_Dados.Financeiro_Contas), Grid_Pai As Grid)
        InitializeComponent()
        _Grid_Pai = Grid_Pai
        _Controlador = New Classe_Link_Varias_Contas(Lista)
        Me.DataContext = _Controlador
    End Sub
    Private Sub Tela_Link_Varias_Contas_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Escape is marked handled up front, and every other key sets Handled back to False so it
        ' keeps routing.
        e.Handled = True
        Select Case e.Key
            Case Key.Escape
                ' Escape follows the button's state, so it does nothing while the back button is
                ' disabled.
                If B_Voltar.IsEnabled Then
                    Call B_Voltar_Click(Nothing, Nothing)
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub

#Region "Controle de Telas"
    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click
        ' Fechou_Tela is raised from the animation callback rather than directly here.
        Call Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, New Animacoes.Opacidade_CallBack(Sub() RaiseEvent Fechou_Tela()), False, Nothing)
    End Sub
#End Region
#Region "ListBox"


    Private Sub Clicou_Botao_Coluna(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim Origem As Object = e.OriginalSource
        ' Walks up the visual tree from the clicked element, so clicks outside any list item do
        ' nothing.
        Dim Item As JaltaRioListBoxItem = Arvore_Visual.Localiza_Visual_Parent(Of JaltaRioListBoxItem)(Origem, Nothing)
        If Item Is Nothing Then Exit Sub

        Dim Dados As S9_Classe_Dados.View_Financeiro_Contas_Detalhes = Item.DataContext
        Dim Tela As New Tela_Link_Financeiro_Contas(Dados.Ordem, True, False, False, False)
        Call Modulo_Animacoes.Exibir_Tela(Tela, _Grid_Pai, Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

#End Region

End Class
