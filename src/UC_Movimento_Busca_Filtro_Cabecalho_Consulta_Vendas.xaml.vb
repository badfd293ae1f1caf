' Header filter bar for a sales search. On first load it locates its enclosing Tela_Busca_Simples
' and hooks that window's KeyDown, so F11 starts a search from anywhere in the window. A search
' first restarts the controller's editable item list and then asks the parent to run its search.
Imports JaltaRio_Funcoes
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports System.Windows
Imports System.Windows.Input

Public Class UC_Movimento_Busca_Filtro_Cabecalho_Consulta_Vendas

#Region "Construtor"

    Public Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().

    End Sub

    Public ReadOnly Property Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Movimento, View_Movimento_Pesquisa, Classe_Movimento_Saida_Tela_Saida, Tela_Movimento_Saida)
        Get
            ' The Static local keeps the located parent per instance. A Nothing result is not
            ' cached, so the lookup runs again on the next access.
            Static Tela_Localizada As Tela_Busca_Simples(Of S9DbContext, Movimento, View_Movimento_Pesquisa, Classe_Movimento_Saida_Tela_Saida, Tela_Movimento_Saida)
            If Tela_Localizada Is Nothing Then
                Tela_Localizada = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Busca_Simples(Of S9DbContext, Movimento, View_Movimento_Pesquisa, Classe_Movimento_Saida_Tela_Saida, Tela_Movimento_Saida))(Me, Nothing)
            End If
            Return Tela_Localizada
        End Get
    End Property

    Private Sub UC_Movimento_Busca_Filtro_Cabecalho_Consulta_Vendas_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire again when the control re-enters the visual tree, and this flag stops
        ' the parent handler from being attached twice.
        Static Handled As Boolean = False
        If Handled Then Return
        Handled = True

        ' The control must already sit inside that Tela_Busca_Simples when Loaded runs.
        AddHandler Tela_Pai.KeyDown, AddressOf UC_Movimento_Busca_Filtro_Cabecalho_KeyDown
        MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

#End Region

#Region "Click Botões"
    ''' <summary>
    ''' Wired both to this control's KeyDown and, from Loaded, to the parent window's KeyDown.
    ''' </summary>
    Private Sub UC_Movimento_Busca_Filtro_Cabecalho_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.Key
            Case Key.F11
                If B_Buscar_Movimento.IsEnabled Then
                    B_Buscar_Movimento.Focus()
                    B_Buscar_Movimento_Click()
                    e.Handled = True
                End If

        End Select
    End Sub

    Private Sub B_Buscar_Movimento_Click() Handles B_Buscar_Movimento.Click

        ' The cast assumes the parent's controller is a Classe_Movimento_Saida_Tela_Saida. The
        ' item list is restarted before the search runs.
        DirectCast(Tela_Pai.Controlador, Classe_Movimento_Saida_Tela_Saida).Controlador_Itens.Inicia_Lista_Editavel()

        Tela_Pai.Buscar_Clicou_Lupa()

    End Sub
#End Region

End Class
