Imports S9_Ambiente
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Recursos
Imports System.Windows
Imports System.Windows.Controls

Public Class ComponentLaunchScreen
    ''' <summary>
    ''' Variável para o controle das ações no Task
    ''' </summary>
    ''' <remarks></remarks>
    Private _Task As TaskCompletionSource(Of Object) = Nothing
    ''' <summary>
    ''' Variável que carrega o container raiz, onde a tela em si será incluida para exibicão
    ''' </summary>
    ''' <remarks></remarks>
    Private _Container_Raiz As Grid
    ''' <summary>
    ''' Nome da Variável que carrega o container raiz, onde a tela em si será incluida para exibicão
    ''' </summary>
    ''' <remarks></remarks>
    Private _Container_Desabilitar As Grid
    ''' <summary>
    ''' Controlador da Tela
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Controlador As Movimento_Lancar_Componentes_Industria
    ''' <summary>
    ''' Construtor da Tela de Saida
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub New(ByVal Container_Raiz As Grid, ByVal Container_Desabilitar As Grid, ByVal Controlador_Movimento As Classe_Movimento)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Add qualquer inicialização após a chamada InitializeComponent().
        _Container_Raiz = Container_Raiz
        _Container_Desabilitar = Container_Desabilitar

        _Controlador = New Movimento_Lancar_Componentes_Industria(Busca_Produto, Controlador_Movimento)

        ' DataContext is set after the controller exists, so the bindings resolve against it.
        DataContext = Controlador

    End Sub
    ''' <summary>
    ''' Exibe a tela na modalidade Janela de Visualização
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Async Function Processar_Componentes(ByVal Tela_Raiz As Grid, ByVal Tela_Em_Si As Grid, ByVal Controlador_Movimento As Classe_Movimento) As Task(Of Object)
        ' The constructor is private, so this method is the only way to show the screen. The
        ' returned task completes on confirm or back, always with a plain Object that carries no
        ' data.
        Dim Tela = New ComponentLaunchScreen(Tela_Raiz, Tela_Em_Si, Controlador_Movimento)

        Return Await Tela.Exibir(Tela_Raiz, Tela_Em_Si)
    End Function
    ''' <summary>
    ''' Exibe a tela
    ''' </summary>
    ''' <remarks></remarks>
    Private Function Exibir(ByVal Tela_Raiz As Grid, Tela_Em_Si As Grid) As Task(Of Object)
        ' A new TaskCompletionSource is created before the screen is displayed, so keys and
        ' buttons always complete this display's task.
        _Task = New TaskCompletionSource(Of Object)

        ' The callback passed here moves keyboard focus to the next element, so the user can start
        ' typing without clicking.
        Modulo_Animacoes.Exibir_Tela(Me, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Sub() MoveFocus(New Input.TraversalRequest(Input.FocusNavigationDirection.Next)), Nothing, True, Nothing)

        Return _Task.Task
    End Function

#Region "Busca_Produto"
    Private Sub Busca_Produto_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Produto.Clicou_Lupa
        ' The industry filter is reset on every lookup, before Selecionar runs.
        _Controlador.Detalhe_Produto.Controlador_Filtros_Avancado.Industria = Classe_ProdServ_Filtros_Avancados.Tipos_Industria.Ambos

        _Controlador.Detalhe_Produto.Selecionar(_Container_Raiz, _Container_Desabilitar, "Produtos - Consulta 2", Quantidade, Busca_Produto.Text, Nothing, Nothing)
    End Sub
    Private Sub Busca_Produto_Seta_Cima(sender As Object, e As JaltaRioControls.Seta_CimaEventArgs) Handles Busca_Produto.Seta_Cima
        ' The grid or edition lookup opens only while the search field reports an error. Product
        ' types other than these two do nothing.
        If Not String.IsNullOrEmpty(Busca_Produto.Mensagem_Erro) Then
            Select Case _Controlador.Detalhe_Produto.Linha_Detalhe.Tipo
                Case JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Com_Grade)
                    _Controlador.Detalhe_Produto.Busca_Grade(_Container_Raiz, _Container_Desabilitar, Quantidade, Busca_Produto, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento)

                Case JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Produto_Composto)
                    _Controlador.Detalhe_Produto.Busca_Edicao(_Container_Raiz, _Container_Desabilitar, Quantidade, Busca_Produto, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento)

            End Select
        End If
    End Sub
#End Region

#Region "Funcões da Tela"
    Private Sub UC_Movimento_Lancar_Componentes_Industria_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyDown
        ' F2 and Escape are marked handled so they do not bubble to the host. Any other key is
        ' released again so ancestors still receive it.
        e.Handled = True

        Select Case e.Key
            Case Input.Key.F2 'Confirmar
                Confirmar()

            Case Input.Key.Escape 'Voltar
                Voltar()

            Case Else
                e.Handled = False

        End Select
    End Sub
#End Region

#Region "Funcoes dos Botões"
    Private Sub Button_Confirmar_Click(sender As Object, e As RoutedEventArgs) Handles Button_Confirmar.Click
        Confirmar()
    End Sub
    Private Sub Button_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles Button_Voltar.Click
        Voltar()
    End Sub
#End Region

#Region "Ações Visuais"
    Private Sub Voltar()
        ' SetResult may be called only once per TaskCompletionSource; a second call, such as
        ' Escape after the task already completed, throws InvalidOperationException.
        _Task.SetResult(New Object)
    End Sub
#End Region

End Class
