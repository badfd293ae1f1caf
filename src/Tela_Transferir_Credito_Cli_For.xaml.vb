' A WPF window that moves credit from one client or supplier record to another, each side with its
' own branch. The window builds a lazily created transfer controller from the screen type and
' binds it as DataContext. Branch lookups and client/supplier searches write the chosen records
' into the controller's "de" (from) and "para" (to) detail objects. The Transfer button or F2 runs
' the controller's transfer on a worker thread behind a waiting spinner. A success dialog appears
' only if the transfer returns True.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Funcoes.Dialogo
Imports JaltaRio_Funcoes

Public Class Tela_Transferir_Credito_Cli_For
#Region "Variaveis"
    ''' <summary>
    ''' Search screens for the source and destination client/supplier. Each is passed to
    ''' Prepara_Fornecedor_Cliente when its magnifier is clicked.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    Private WithEvents _Pesquisa_Fornecedor_Cliente_Para As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

    ''' <summary>
    ''' Set once in the constructor. It decides whether the screen works with clients or suppliers,
    ''' which drives the controller, search title and filter flags.
    ''' </summary>
    Private _Tipo_Tela As Enumerador.Financeiro.Tipo_Tela_Lancamento_Credito
    Private _Tipo_Tela_Log As Log.[Enum].Telas

#End Region

#Region "Propriedades"
    Public ReadOnly Property Tipo_Tela As Enumerador.Financeiro.Tipo_Tela_Lancamento_Credito
        Get
            Return _Tipo_Tela
        End Get
    End Property

    ''' <summary>
    ''' Cliente maps to the client transfer log screen. Every other screen type, including
    ''' Fornecedor, falls to the supplier one.
    ''' </summary>
    Public ReadOnly Property Tipo_Tela_Log As Log.[Enum].Telas
        Get
            If Tipo_Tela = Enumerador.Financeiro.Tipo_Tela_Lancamento_Credito.Cliente Then
                Return Log.[Enum].Telas.Transferir_Credito_Cliente

            Else
                Return Log.[Enum].Telas.Transferir_Credito_Fornecedor

            End If

        End Get
    End Property

    Private _Controlador As Classe_Financeiro_Credito_Transferencia
    ''' <summary>
    ''' Created on first read using Tipo_Tela, so _Tipo_Tela must already be set by then. Later
    ''' changes to the type would not reach an existing controller.
    ''' </summary>
    Public ReadOnly Property Controlador As Classe_Financeiro_Credito_Transferencia
        Get
            If _Controlador Is Nothing Then
                _Controlador = New Classe_Financeiro_Credito_Transferencia(Tipo_Tela)

            End If

            Return _Controlador

        End Get
    End Property
#End Region

#Region "Contrutores"
    Public Sub New(ByVal Tipo As S9_Ambiente.Enumerador.Financeiro.Tipo_Tela_Lancamento_Credito)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _Tipo_Tela = Tipo

        ' Must come after _Tipo_Tela is assigned, because this first read of Controlador builds
        ' the controller with the current type.
        Me.DataContext = Controlador

    End Sub
#End Region

#Region "Eventos Tela"
    Private Sub Tela_Transferir_Credito_Cli_For_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        ' A Static local in an instance method is kept per window instance. Loaded can fire again
        ' when the window re-enters the visual tree, and this flag limits the initial focus move
        ' to the first time.
        Static _focusRequested As Boolean = False

        If _focusRequested Then Exit Sub

        _focusRequested = True
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

    End Sub

    Private Sub B_Transferir_Click(sender As Object, e As RoutedEventArgs) Handles B_Transferir.Click
        Transferir()

    End Sub

    Private Sub B_Novo_Click(sender As Object, e As RoutedEventArgs) Handles B_Novo.Click
        Limpar()

    End Sub

    Private Sub Tela_Transferir_Credito_Cli_For_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front, and Case Else clears it, so only F2, F5 and Escape are consumed
        ' and other keys route normally.
        e.Handled = True

        Select Case e.Key
            Case Key.F2
                ' Shortcuts check the button's IsEnabled, so F2 or F5 cannot run an action the
                ' bound button currently disallows.
                If B_Transferir.IsEnabled Then
                    Transferir()

                End If

            Case Key.F5
                If B_Novo.IsEnabled Then
                    Limpar()

                End If

            Case Key.Escape
                ' Escape closes the window, passing False.
                Fechar(False)

            Case Else
                e.Handled = False

        End Select

    End Sub
#End Region

#Region "Funções"
    Private Sub Limpar()
        Controlador.Limpar()

    End Sub

    ''' <summary>
    ''' Async Sub so the UI thread stays free while Controlador.Transferir runs inside Task.Run.
    ''' Executou is captured by the lambda and read only after the Await. Controller code must
    ''' therefore tolerate running off the UI thread.
    ''' </summary>
    Private Async Sub Transferir()
        Dim Tela As New Espera_Circular
        Dim Executou As Boolean

        Exibir_Tela(Tela, Tela_Em_Si)
        Await Task.Run(Sub() Executou = Controlador.Transferir())
        ' The spinner is hidden whether or not the transfer succeeded; only the success message
        ' depends on Executou.
        Ocultar_Tela(Tela, 300)

        If Executou Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Transferência realizada com sucesso.", , , , , , , B_Transferir)

        End If

    End Sub


    Private Sub Filial_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Filial.Clicou_Lupa
        ' The branch search excludes inactive branches through the predicate, and starts from the
        ' text already typed in Filial. The result goes to the source-side branch detail.
        Controlador.Detalhe_Filiais_Transferir_De.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Cliente_Fornecedor_Codigo, Nothing, Filial.Text, Function(F As Filiais) Not F.Inativo, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Filial, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")

    End Sub

    Private Sub Filial_Para_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Filial_Para.Clicou_Lupa
        ' Same as the source-side branch lookup, but it fills the destination branch detail and
        ' uses the destination controls.
        Controlador.Detalhe_Filiais_Transferir_Para.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Cliente_Fornecedor_Codigo_Para, Nothing, Filial_Para.Text, Function(F As Filiais) Not F.Inativo, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Filial_Para, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")

    End Sub

    Private Sub Cliente_Fornecedor_Codigo_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Cliente_Fornecedor_Codigo.Clicou_Lupa
        ' The typed code becomes the search's initial text and the field is then cleared. The
        ' chosen record arrives later through the Terminou_Pesquisa handler.
        Prepara_Fornecedor_Cliente(Cliente_Fornecedor_Codigo, Cliente_Fornecedor_Codigo.Text, Cliente_Fornecedor_Codigo, _Pesquisa_Fornecedor_Cliente, Controlador.Detalhe_Cli_For_Transferir_De)
        Cliente_Fornecedor_Codigo.Text = ""

    End Sub

    Private Sub Cliente_Fornecedor_Codigo_Para_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Cliente_Fornecedor_Codigo_Para.Clicou_Lupa
        Prepara_Fornecedor_Cliente(Cliente_Fornecedor_Codigo_Para, Cliente_Fornecedor_Codigo_Para.Text, Cliente_Fornecedor_Codigo_Para, _Pesquisa_Fornecedor_Cliente_Para, Controlador.Detalhe_Cli_For_Transferir_Para)
        Cliente_Fornecedor_Codigo_Para.Text = ""

    End Sub

    Private Overloads Sub Prepara_Fornecedor_Cliente(ByVal Retorno_Foco As Control, ByVal Texto_Inicial As String, ByVal Retorno_Foco_Cancelamento As Control, ByVal Pesquisa As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For), ByVal Detalhe_Cli_For As Detalhes_Sub_Tabela(Of Cli_For))

        ' True on the supplier screen. For example, Fornecedor gives the title "Fornecedores -
        ' Busca" with only Tipo_Fornecedor set, while Cliente gives "Clientes - Busca" with only
        ' Tipo_Cliente set.
        Dim Mostrar_Dialogo As Boolean = CBool(Tipo_Tela = Enumerador.Financeiro.Tipo_Tela_Lancamento_Credito.Fornecedor)

        ' Construction, filter setup, handlers and opening all happen only when the passed search
        ' is Nothing.
        If Pesquisa Is Nothing Then
            Pesquisa = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)(IIf(Mostrar_Dialogo, "Fornecedores", "Clientes") & " - Busca", New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro", "Nome", New CustomerSupplierSearchFilterView(), Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, S9_Ambiente.Ambiente.Versao_Shop.Todas, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)
            Dim Controlador_Filtro As Classe_Configuracoes_Filtros_Cli_For

            ' Photo search starts on only for the full layout, and any later template change
            ' switches it on.
            AddHandler Pesquisa.Alterou_Template, Sub(Template, Layout)
                                                      Dispatcher.Invoke(Sub() Pesquisa.Controlador.Pesquisar_Fotos = True)
                                                  End Sub
            Pesquisa.Controlador.Pesquisar_Fotos = (Pesquisa.Layout_Inicial = "Busca_Completa_CliFor")

            Controlador_Filtro = Pesquisa.Controlador.Controlador_Filtro
            With Controlador_Filtro
                ' The filter is reset first so no earlier criteria remain. Then exactly one person
                ' type is enabled, the search is limited to active records, and 3 records are
                ' shown per page.
                .Limpar_Propriedades()

                .Tipo_Cliente = Not Mostrar_Dialogo
                .Tipo_Comissionado = False
                .Tipo_Outros = False
                .Tipo_Revendedor = False
                .Tipo_Fornecedor = Mostrar_Dialogo
                .Tipo_Funcionario = False
                .Ativo = True
                .Registros_Pagina = 3

            End With

            Pesquisa.MinHeight = 480
            Pesquisa.MinWidth = 850

            ' The window grows to the search's 480x850 minimum over 100 ms. The search opens in
            ' the width animation's completion callback, so it appears only after the resize. It
            ' starts fully transparent and Exibir then shows it.
            Animar_Altura(Me, Me.ActualHeight, Pesquisa.MinHeight, Nothing, 100, 0, Sub() Me.Height = Pesquisa.MinHeight, False)
            Animar_Largura(Me, Me.ActualWidth, Pesquisa.MinWidth, Nothing, 100, 0, Sub()
                                                                                    Pesquisa.Opacity = 0
                                                                                    Pesquisa.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Retorno_Foco, Texto_Inicial, New Thickness(30, 25, 30, 25), Retorno_Foco_Cancelamento, False, Botoes_Controle_Tela.Mostrar_Chanfro, True, True, True)
                                                                                    Pesquisa.Exibir(100, 0, Nothing, True)
                                                                                    Me.Width = Pesquisa.MinWidth
                                                                                End Sub, False)

            'Adiciona o Handles
            AddHandler Pesquisa.Terminou_Pesquisa, Sub(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento)

                                                       ' The window shrinks back to its own minimum size on
                                                       ' both cancel and selection.
                                                       Animar_Altura(Me, Me.ActualHeight, Me.MinHeight, Nothing, 100, 0, Sub() Me.Height = Me.MinHeight, True)
                                                       Animar_Largura(Me, Me.ActualWidth, Me.MinWidth, Nothing, 100, 0, Sub() Me.Width = Me.MinWidth, True)

                                                       If Cancelado Then Exit Sub

                                                       ' Detail values are written between
                                                       ' Desabilita_Buscas True and False. The key gets
                                                       ' Codigo, the saved value gets Ordem, and the
                                                       ' displayed text gets Nome.
                                                       Detalhe_Cli_For.Desabilita_Buscas = True
                                                       Detalhe_Cli_For.Valor_Chave = Entidade_Selecionada.Codigo
                                                       Detalhe_Cli_For.Valor_Salvar = Entidade_Selecionada.Ordem
                                                       Detalhe_Cli_For.Valor_Detalhe = Entidade_Selecionada.Nome
                                                       Detalhe_Cli_For.Desabilita_Buscas = False
                                                   End Sub

        End If

    End Sub

#End Region

End Class
