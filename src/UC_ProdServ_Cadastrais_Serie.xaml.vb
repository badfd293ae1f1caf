Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports JaltaRio_Classe_Dados
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

''' <summary>
''' Series list for one product, shown inside FractionalStockScreen. It relies on the parent's
''' series controller for searching, filters and the branch lookup.
''' </summary>
Public Class ProductSeriesControl
    ' Propriedades
    Public Property Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.ProdServ_Cadastrais_Serie
    Public Property Tela_Pai As FractionalStockScreen
        Get
            Return _Tela_Pai
        End Get
        Set(value As FractionalStockScreen)
            _Tela_Pai = value
            ' Every assignment adds another handler to the series controller's search event. The
            ' parent chain must already be built when this runs, and it must be set before Loaded,
            ' which starts a search through _Tela_Pai.
            AddHandler Tela_Pai.Tela_Pai.Controlador_Produtos.Controlador_Series.Pesquisa_Concluida, AddressOf _Controlador_Serie_Pesquisou
        End Set
    End Property
    Private _Tela_Pai As FractionalStockScreen

    Private WithEvents _Espera_Circular As Espera_Circular

    Public Property Ordem_Produto As Integer
        Get
            Return _Ordem_Produto
        End Get
        Set(value As Integer)
            _Ordem_Produto = value
        End Set
    End Property
    Private _Ordem_Produto As Integer

    ' Construtor
    Public Sub New(Ordem_Produto As Integer)
        ' Chamada necessária ao designer.
        InitializeComponent()

        _Ordem_Produto = Ordem_Produto
    End Sub

    Private Sub B_Ajuda_Series_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Series.MouseUp
        ' Static keeps the popup for this instance between clicks. A new one is shown only when
        ' none exists or the last one is hidden, so clicks do not stack popups.
        Static Ajuda_Series As Ajuda_Series_ProdServ

        ' Exibe o ajuda
        If Ajuda_Series Is Nothing OrElse Ajuda_Series.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Oculto Then
            Ajuda_Series = New Ajuda_Series_ProdServ
            Ajuda_Series.Mostrar(Me, B_Ajuda_Series)
        End If
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' Retorna para a tela de produtos/serviços
        Tela_Pai.Remove_Tela_Serie()
    End Sub

    Private Sub Buscar_Clicou_Lupa() Handles Buscar.Clicou_Lupa
        ' Cria o animação de espera
        _Espera_Circular = New Espera_Circular
        ' The animation stays up until _Controlador_Serie_Pesquisou hides it when the search
        ' completes.
        Modulo_Animacoes.Exibir_Tela(_Espera_Circular, Tela_Raiz, Tela_Em_Si)

        _Tela_Pai.Tela_Pai.Controlador_Produtos.Controlador_Series.Pesquisar(Buscar.Text, Ordem_Produto)
    End Sub

    Private Sub M_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Disponivel.SubmenuClosed
        ' Reseta a busca de 7 segundos
        Buscar.Reseta_7_Segundos()
    End Sub
    Private Sub B_Gravar_Click() Handles B_Gravar.Click
        Try
            _Tela_Pai.Tela_Pai.Controlador_Produtos.Controlador_Series.Controlador_Filtro_Serie.Gravar_Lista()

        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", "Houve o erro abaixo ao gravar os filtros da tela de busca." + vbCrLf + vbCrLf +
                           ex.Message, , , , , , , B_Gravar)
        End Try
    End Sub
    Private Sub B_Limpar_Click() Handles B_Limpar.Click
        ' Limpa a busca
        _Tela_Pai.Tela_Pai.Controlador_Produtos.Controlador_Series.Controlador_Filtro_Serie.Limpar_Propriedades()
    End Sub

    Private Sub UC_ProdServ_Cadastrais_Serie_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        ' Indica se essa tela já foi carregada
        Static tela_carregada As Boolean

        If tela_carregada Then
            Exit Sub
        Else
            tela_carregada = True
        End If

        ' Este evento é disparado toda vez que a tela é focalizada.
        ' Não movo os eventos para a inicialização
        ' Do formulário, por causa da animação complexa ao
        ' carregar a tela, no qual oculta e exibe a tela inteira.

        Buscar.Focus()

        Buscar_Clicou_Lupa()
    End Sub

    Private Sub UC_ProdServ_Cadastrais_Serie_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' Atalho para teclas de funções
        e.Handled = True

        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

            Case Key.F5
                B_Limpar_Click()

            Case Key.F2
                B_Gravar_Click()

            Case Key.F3
                ' Seta o foco no campo Nome
                If Buscar.IsEnabled Then Buscar.Focus()

            Case Key.Escape
                ' Ao apertar o ESC pelo teclado, ele simula como se tivesse clicado
                ' no botão. Permitindo tanto o click quanto o enter execute a mesma coisa
                If B_Voltar.IsEnabled Then B_Voltar_Click()

            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Filial_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Filial_Busca.Clicou_Lupa
        ' Busca Filiais
        Tela_Pai.Tela_Pai.Controlador_Produtos.Controlador_Series.Controlador_Filtro_Serie.Detalhe_Filial.Selecionar(Tela_Raiz,
                   Tela_Em_Si,
                   "Filiais - Busca",
                   Buscar, Nothing, Filial_Busca.Text, , , , , , , , Buscar)
    End Sub
    ''' <summary>
    ''' Tab inside either filter menu jumps to the search box instead of moving to the next menu
    ''' item.
    ''' </summary>
    Private Sub Menu_Item_KeyDown(sender As Object, e As KeyEventArgs) Handles M_Disponivel.KeyDown, M_Filial.KeyDown
        ' Atalho para teclas de funções
        e.Handled = True

        Select Case e.Key
            Case Key.Tab
                ' Avanço para a pesquisa ao apertar o TAB pelo teclado, ele simula que clicou na lupa
                Buscar.Focus()

            Case Else
                e.Handled = False
        End Select
    End Sub
    Private Sub M_Filial_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Filial.SubmenuClosed
        ' Atualiza o texto ao clicar fora do menu sem apertar o enter do teclado
        ' Faz isso para não interromper a navegação do Tab
        Filial_Busca.GetBindingExpression(TextBox.TextProperty).UpdateSource()
    End Sub
    Private Sub _Controlador_Serie_Pesquisou(sender As Object, e As Pesquisa_ConcluidaEventArgs)
        e.Handled = True

        ' Verifica se ocorreu erro
        If e.Exception IsNot Nothing Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message)
        End If

        ' Oculta a animação de espera
        If _Espera_Circular Is Nothing Then Exit Sub

        Modulo_Animacoes.Ocultar_Tela(_Espera_Circular,
                                 CallBack:=Sub()
                                               Buscar.Focus()
                                               _Espera_Circular = Nothing
                                           End Sub)
    End Sub
End Class
