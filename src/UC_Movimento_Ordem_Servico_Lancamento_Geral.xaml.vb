' Code-behind for the general entry area of a service-order screen. It lets the user pick a
' customer and a product by typing a code or through a search popup, register new ones on the
' spot, type a product without registration, and look up earlier orders by any of eight detail
' fields. All order data lives in the parent screen's controller, cast to
' Classe_Saida_Tela_Ordem_Servico, and the handlers keep its customer and product ordem, codigo
' and nome in step with the boxes. The two _Buscando flags are set before a search popup opens and
' cleared when it reports Terminou_Pesquisa, so LostFocus handlers that fire meanwhile leave
' half-typed text alone. Seta_Cliente and Seta_Prod_Serv resolve typed codes and newly registered
' records by ordem first, then by codigo, and clear the fields when nothing is found.
Imports S9_Classe_Dados
Imports S9_Classes
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Funcoes
Imports JaltaRio_Funcoes
Imports JaltaRio_Classe_Dados

Partial Public Class ServiceOrderEntryControl
    Implements INotifyPropertyChanged

#Region "Propriedades"

    ''' <summary>
    ''' Tela de importação de Ordens de Serviço
    ''' </summary>
    Private WithEvents _Tela_Importa_OS As ServiceOrderImportScreen

    ''' <summary>
    ''' Tela mãe que contém este componente
    ''' </summary>
    Public Property Tela_Pai As Tela_Movimento_Ordem_Servico_Lancamento

    ''' <summary>
    ''' Indica que a busca por Cliente esta sendo realizada
    ''' </summary>
    Dim _Buscando_Cli_For As Boolean = False

    ''' <summary>
    ''' Indica que a busca por Produtos/Serviços esta sendo realizada
    ''' </summary>
    Dim _Buscando_Prod_Serv As Boolean = False

    ''' <summary>
    ''' Permite preencher o cliente para aparecer em outras telas abertas
    ''' </summary>
    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, View_Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

    ''' <summary>
    ''' Permite preencher os Produtos/Serviços para aparecer em outras telas abertas
    ''' </summary>
    Private WithEvents _Pesquisa_Prod_Serv As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)

    ''' <summary>
    ''' Guarda se a tela está pinada ou não (não poder trocar de template)
    ''' </summary>
    Public Property Pinado_Cli_For As Boolean
        Get
            Return _Pinado_Cli_For
        End Get
        Set(value As Boolean)
            _Pinado_Cli_For = value
            ' The setter raises PropertyChanged with the property name so bindings on
            ' Pinado_Cli_For refresh. It raises it on every set, even when the new value equals
            ' the old one.
            Envia_Propriedade_Alterada("Pinado_Cli_For")
        End Set
    End Property
    ''' <summary>
    ''' Backing field for Pinado_Cli_For; it starts as False until the owner sets the property.
    ''' </summary>
    Dim _Pinado_Cli_For As Boolean

#End Region

#Region "Construtor"

    ''' <summary>
    ''' Only the designer setup runs here. Tela_Pai must be assigned by the owner before any handler
    ''' fires, because nearly every handler reads Tela_Pai.Controlador without a null check and
    ''' would throw a NullReferenceException otherwise.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region


#Region "Métodos"

    ''' <summary>
    ''' Clicking the debit message opens a DebitWarningPanel built from the parent's controller and
    ''' the customer search box, shown over the parent screen's root and own area.
    ''' </summary>
    Private Sub Mensagem_Debito_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Mensagem_Debito.MouseUp
        Dim Pop_Up_Funcionarios As DebitWarningPanel

        'Instancia o Pop_Up
        Pop_Up_Funcionarios = New DebitWarningPanel(Me.Tela_Pai.Controlador, Me.Cliente_Busca)

        'Exibe o Pop_Up
        Modulo_Animacoes.Exibir_Tela(Pop_Up_Funcionarios, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    ''' <summary>
    ''' Backspace does not raise PreviewTextInput, so deleting text would otherwise leave a
    ''' registered product linked. This handler unlinks it in that case so the combo text is treated
    ''' as a product without registration.
    ''' </summary>
    Private Sub Combo_Produto_Sem_Cadastro_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Combo_Produto_Sem_Cadastro.PreviewKeyDown
        If e.Key = Key.Back Then
            ' Ordem on the movement controller, Codigo_Prod_Serv and Linha.Ordem_Prod_Serv are
            ' cleared together; the same trio is reset in PreviewTextInput and
            ' Produto_Nome_LostFocus, and all three must change together or the line keeps a stale
            ' product reference.
            DirectCast(Me.Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Ordem_Prod_Serv = Nothing
            DirectCast(Me.Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Codigo_Prod_Serv = ""
            DirectCast(Me.Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Linha.Ordem_Prod_Serv = CType(Nothing, Integer?)
        End If
    End Sub

    Private Sub Combo_Produto_Sem_Cadastro_KeyDown(sender As Object, e As KeyEventArgs) Handles Combo_Produto_Sem_Cadastro.KeyDown


    End Sub

    ''' <summary>
    ''' PreviewTextInput is raised before the typed character is inserted, so Text here is the
    ''' content as it was before this keystroke. The suggestion list is loaded when that previous
    ''' text is exactly three characters long. For example, with "abc" in the box, typing "d"
    ''' triggers the load.
    ''' </summary>
    Private Sub Combo_Produto_Sem_Cadastro_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Combo_Produto_Sem_Cadastro.PreviewTextInput

        ' Static keeps the last three-letter prefix that caused a load across calls on this
        ' instance. For example, after "abc" loaded once, deleting back to "abc" and typing "x"
        ' finds Letras equal to "abc" and skips a second load.
        Static Letras As String = ""

        ' Typing clears the warning and error texts on the product search box, such as the service
        ' rejection set by Seta_Prod_Serv, since the user is now entering a free-text product
        ' instead.
        Produto_Busca.Mensagem_Atencao = ""
        Produto_Busca.Mensagem_Erro = ""

        ' Any typed character in the free-text combo unlinks a registered product, so the line
        ' will carry only the typed name unless a product is picked again.
        DirectCast(Me.Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Ordem_Prod_Serv = Nothing
        DirectCast(Me.Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Codigo_Prod_Serv = ""
        DirectCast(Me.Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Linha.Ordem_Prod_Serv = CType(Nothing, Integer?)

        ' GetValueOrDefault turns a Nothing ordem into 0, so the three-letter test also passes
        ' when no registered product is linked.
        If Combo_Produto_Sem_Cadastro.Text.Trim.Length = 3 AndAlso DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Ordem_Prod_Serv.GetValueOrDefault() = 0 Then
            If Letras = Combo_Produto_Sem_Cadastro.Text.Trim Then
                Exit Sub
            End If
            ' Remember this prefix before loading, so the early exit above can compare against it
            ' next time.
            Letras = Combo_Produto_Sem_Cadastro.Text.Trim
            ' The controller fills the list of products without registration used by the combo,
            ' passing 50 as its argument.
            Tela_Pai.Controlador.Preenche_Lista_Produtos_Sem_Cadastros(50)
        End If

    End Sub

    Private Sub B_Ajuda_Campos_Detalhes_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Campos_Detalhes.MouseUp

        ' Static keeps the popup reference between clicks on this instance. A new help popup is
        ' created only when none exists yet or the previous one reports Fechado, so clicking again
        ' while it is open does nothing.
        Static B_Ajuda_Campos_Detalhes_Tela As Ajuda_Campos_Detalhes

        If B_Ajuda_Campos_Detalhes_Tela Is Nothing OrElse B_Ajuda_Campos_Detalhes_Tela.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then

            'Instancia o pop_up
            B_Ajuda_Campos_Detalhes_Tela = New Ajuda_Campos_Detalhes

            'Exibe o Pop_Up
            B_Ajuda_Campos_Detalhes_Tela.Mostrar(Me, B_Ajuda_Campos_Detalhes, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Opens a product registration screen without its search view. Gravou_Prod routes the saved
    ''' product to Seta_Prod_Serv and Fechou_Tela returns focus to Produto_Busca; the handlers are
    ''' attached to the new screen created on each click. Forcar_Carregar(True) runs before the
    ''' screen is built.
    ''' </summary>
    Private Sub B_Adicionar_Produto_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Produto.Click

        'Força o carregamento de todos os módulos
        Me.Tela_Pai.DChecker.Forcar_Carregar(True)

        'Tela em que o Produto/Serviço será cadastrado
        Dim Tela_Adicao_ProdServ As New Tela_ProdServ

        'Método executado quando a tela de cadastro de Produto/Serviço é fechada
        AddHandler Tela_Adicao_ProdServ.Fechou_Tela, AddressOf Cli_For_Prod_Serv_Cadastro_Fechou_Tela

        'Método executado quando um Produto/Serviço é gravado na tela de Cadastro de Produto/Serviço
        AddHandler Tela_Adicao_ProdServ.Gravou_Prod, AddressOf Cli_For_Prod_Serv_Gravou_Prod_Serv

        'Exibe a tela de Cadastro de Produto/Serv
        Tela_Adicao_ProdServ.Exibir_Sem_Tela_Busca(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Visibility.Visible, True, Visibility.Collapsed, Nothing, True, Tela_Pai.Menu_Pai)

    End Sub

    ''' <summary>
    ''' Opens a customer registration screen without its search view. Gravou_Cli_For routes the
    ''' saved customer to Seta_Cliente and Fechou_Tela returns focus to Cliente_Busca.
    ''' Forcar_Carregar(True) runs before the screen is built.
    ''' </summary>
    Private Sub B_Adicionar_Cliente_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Cliente.Click

        'Força o carregamento de todos os módulos
        Me.Tela_Pai.DChecker.Forcar_Carregar(True)

        'Tela em que o cliente será cadastrado
        Dim Tela_Adicao_Cliente As New Tela_Cli_For

        'Método executado quando a tela de cadastro de cliente é fechada
        AddHandler Tela_Adicao_Cliente.Fechou_Tela, AddressOf Cli_For_Cadastro_Fechou_Tela

        'Método executado quando um cliente é gravado na tela de Cadastro de Cliente
        AddHandler Tela_Adicao_Cliente.Gravou_Cli_For, AddressOf Cli_For_Gravou_Cli_For

        'Exibe a tela de Cadastro de Cliente
        Tela_Adicao_Cliente.Exibir_Sem_Tela_Busca(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Visibility.Visible, "", False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, Tela_Pai.Menu_Pai)

    End Sub

    ''' <summary>
    ''' Assigning the WithEvents field unhooks the previous import screen's events and hooks the new
    ''' one, so Copiar_Detalhes_OS is handled only for the most recent search. The detail text box
    ''' is passed to the screen along with the parent's root and own area.
    ''' </summary>
    Private Sub B_Pesquisar_Detalhe1_Click(sender As Object, e As RoutedEventArgs) Handles B_Pesquisar_Detalhe1.Click

        'Executa a busca
        _Tela_Importa_OS = New ServiceOrderImportScreen(ServiceOrderImportScreen.Aberta_Por.Tela_OS, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Detalhe_1_Text)
        ' The filter must be set after construction and before Pesquisar, so the search runs on
        ' the detail text as it is now.
        _Tela_Importa_OS.Controlador_OS.Controlador_Filtro.Detalhe_1 = Detalhe_1_Text.Text

        _Tela_Importa_OS.Pesquisar()

    End Sub

    ''' <summary>
    ''' Same as the detail 1 search, using Detalhe_2_Text and the Detalhe_2 filter field.
    ''' </summary>
    Private Sub B_Pesquisar_Detalhe2_Click(sender As Object, e As RoutedEventArgs) Handles B_Pesquisar_Detalhe2.Click

        'Executa a busca
        _Tela_Importa_OS = New ServiceOrderImportScreen(ServiceOrderImportScreen.Aberta_Por.Tela_OS, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Detalhe_2_Text)
        _Tela_Importa_OS.Controlador_OS.Controlador_Filtro.Detalhe_2 = Detalhe_2_Text.Text

        _Tela_Importa_OS.Pesquisar()

    End Sub

    ''' <summary>
    ''' Same as the detail 1 search, using Detalhe_3_Text and the Detalhe_3 filter field.
    ''' </summary>
    Private Sub B_Pesquisar_Detalhe3_Click(sender As Object, e As RoutedEventArgs) Handles B_Pesquisar_Detalhe3.Click

        'Executa a busca
        _Tela_Importa_OS = New ServiceOrderImportScreen(ServiceOrderImportScreen.Aberta_Por.Tela_OS, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Detalhe_3_Text)
        _Tela_Importa_OS.Controlador_OS.Controlador_Filtro.Detalhe_3 = Detalhe_3_Text.Text

        _Tela_Importa_OS.Pesquisar()

    End Sub

    ''' <summary>
    ''' Same as the detail 1 search, using Detalhe_4_Text and the Detalhe_4 filter field.
    ''' </summary>
    Private Sub B_Pesquisar_Detalhe4_Click(sender As Object, e As RoutedEventArgs) Handles B_Pesquisar_Detalhe4.Click

        'Executa a busca
        _Tela_Importa_OS = New ServiceOrderImportScreen(ServiceOrderImportScreen.Aberta_Por.Tela_OS, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Detalhe_4_Text)
        _Tela_Importa_OS.Controlador_OS.Controlador_Filtro.Detalhe_4 = Detalhe_4_Text.Text

        _Tela_Importa_OS.Pesquisar()

    End Sub

    ''' <summary>
    ''' Same as the detail 1 search, using Detalhe_5_Text and the Detalhe_5 filter field.
    ''' </summary>
    Private Sub B_Pesquisar_Detalhe5_Click(sender As Object, e As RoutedEventArgs) Handles B_Pesquisar_Detalhe5.Click

        'Executa a busca
        _Tela_Importa_OS = New ServiceOrderImportScreen(ServiceOrderImportScreen.Aberta_Por.Tela_OS, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Detalhe_5_Text)
        _Tela_Importa_OS.Controlador_OS.Controlador_Filtro.Detalhe_5 = Detalhe_5_Text.Text

        _Tela_Importa_OS.Pesquisar()

    End Sub

    ''' <summary>
    ''' Same as the detail 1 search, using Detalhe_6_Text and the Detalhe_6 filter field.
    ''' </summary>
    Private Sub B_Pesquisar_Detalhe6_Click(sender As Object, e As RoutedEventArgs) Handles B_Pesquisar_Detalhe6.Click

        'Executa a busca
        _Tela_Importa_OS = New ServiceOrderImportScreen(ServiceOrderImportScreen.Aberta_Por.Tela_OS, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Detalhe_6_Text)
        _Tela_Importa_OS.Controlador_OS.Controlador_Filtro.Detalhe_6 = Detalhe_6_Text.Text

        _Tela_Importa_OS.Pesquisar()

    End Sub

    ''' <summary>
    ''' Same as the detail 1 search, using Detalhe_7_Text and the Detalhe_7 filter field.
    ''' </summary>
    Private Sub B_Pesquisar_Detalhe7_Click(sender As Object, e As RoutedEventArgs) Handles B_Pesquisar_Detalhe7.Click

        'Executa a busca
        _Tela_Importa_OS = New ServiceOrderImportScreen(ServiceOrderImportScreen.Aberta_Por.Tela_OS, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Detalhe_7_Text)
        _Tela_Importa_OS.Controlador_OS.Controlador_Filtro.Detalhe_7 = Detalhe_7_Text.Text

        _Tela_Importa_OS.Pesquisar()

    End Sub

    ''' <summary>
    ''' Same as the detail 1 search, using Detalhe_8_Text and the Detalhe_8 filter field.
    ''' </summary>
    Private Sub B_Pesquisar_Detalhe8_Click(sender As Object, e As RoutedEventArgs) Handles B_Pesquisar_Detalhe8.Click

        'Executa a busca
        _Tela_Importa_OS = New ServiceOrderImportScreen(ServiceOrderImportScreen.Aberta_Por.Tela_OS, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Detalhe_8_Text)
        _Tela_Importa_OS.Controlador_OS.Controlador_Filtro.Detalhe_8 = Detalhe_8_Text.Text

        _Tela_Importa_OS.Pesquisar()

    End Sub

    ''' <summary>
    ''' A new customer search popup is built on every click and assigned to the WithEvents field, so
    ''' Terminou_Pesquisa from it reaches _Pesquisa_Cliente_Terminou_Pesquisa1. It offers the
    ''' simple, medium and full templates and starts from the text already in Cliente_Busca.
    ''' </summary>
    Private Sub Cliente_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Cliente_Busca.Clicou_Lupa


        'Instancia a tela de pesquisa de cliente ao clicar na lupa
        _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, View_Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Clientes - Busca",
                       {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
           "Estilo_Expander_Busca_Movimento",
           "Estilo_Borda_Externa_Movimento",
           "Nome",
           New CustomerSupplierSearchFilterView,
           Nothing, Nothing, False, False, Nothing, "",
           "Últimos Acessados",
           Nothing, True, Nothing, False,
           Ambiente.Versao_Shop.Versao_5,
           New Classe_Cli_For_Movimento,
           Nothing, Nothing, "", Nothing)

        'Mantém um vínculo entre a tela de pesquisa e essa para que o filtro seja o mesmo na tela de pesquisa e nessa
        _Pesquisa_Cliente.Controlador.Controlador_Filtro = New Classe_Configuracoes_Filtros_Cli_For(True, "Lancamento de OS")


        'Configurações dos filtros padrões para exibição em várias telas
        If _Pesquisa_Cliente.Controlador.Controlador_Filtro.Configurado = False Then

            ' Defaults apply only while the filter reports Configurado as False: customers only,
            ' with commissioned, supplier, employee, other and reseller types off. Marking it
            ' Configurado afterwards stops these defaults from overwriting the filter on later
            ' openings.
            _Pesquisa_Cliente.Controlador.Controlador_Filtro.Tipo_Cliente = True

            _Pesquisa_Cliente.Controlador.Controlador_Filtro.Tipo_Comissionado = False
            _Pesquisa_Cliente.Controlador.Controlador_Filtro.Tipo_Fornecedor = False
            _Pesquisa_Cliente.Controlador.Controlador_Filtro.Tipo_Funcionario = False
            _Pesquisa_Cliente.Controlador.Controlador_Filtro.Tipo_Outros = False
            _Pesquisa_Cliente.Controlador.Controlador_Filtro.Tipo_Revendedor = False
            _Pesquisa_Cliente.Controlador.Controlador_Filtro.Configurado = True

        End If

        'Configurações para alterar foto ao mudar o template
        AddHandler _Pesquisa_Cliente.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                           ' The lambda reads the field _Pesquisa_Cliente, not
                                                           ' a copy, so it acts on whatever search object the
                                                           ' field holds when the template changes. Photos are
                                                           ' searched only in the full template; switching to
                                                           ' "Busca_Media_CliFor" sets Pesquisar_Fotos to
                                                           ' False.
                                                           _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
                                                       End Sub

        'Permite pesquisar a foto nas buscas completas
        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = If(_Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor", True, False)

        ' Set before Abrir_Selecao, because moving focus into the popup raises
        ' Cliente_Busca.LostFocus; with the flag on, Cli_For_Busca_LostFocus returns without
        ' resolving the typed text. _Pesquisa_Cliente_Terminou_Pesquisa1 clears it.
        _Buscando_Cli_For = True
        'Abre a pesquisa
        _Pesquisa_Cliente.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Produto_Busca, Cliente_Busca.Text, New Thickness(30, 45, 30, 45),
                                        Cliente_Busca, False, True, True, True, True)

    End Sub



    ''' <summary>
    ''' Resolves a typed customer when the box loses focus. It does nothing during a popup search or
    ''' while Tela_Pai.Editando is set. Otherwise it zeroes the customer for text that cannot be a
    ''' code, pushes the text to its binding, and when the loaded customer row's Codigo differs from
    ''' the controller's Codigo_Cli_For it resolves the customer by code.
    ''' </summary>
    Private Sub Cli_For_Busca_LostFocus(sender As Object, e As RoutedEventArgs) Handles Cliente_Busca.LostFocus


        'Trata o lost focus ao clicar na lista usando o mouse
        If _Buscando_Cli_For = True Then
            ' The popup search is still open; its Terminou_Pesquisa handler will set the customer
            ' instead.
            Exit Sub
        End If

        ' While the parent screen is editing, focus changes must not replace the customer already
        ' on the order.
        If Tela_Pai.Editando Then
            Exit Sub
        End If

        'Se a busca for diferente a coloca o controlador em "BuscandoCliente"
        'ou seta como sendo Consumidor

        If Not IsNumeric(Cliente_Busca.Text) OrElse Cliente_Busca.Text.Length > If(Ambiente.Clientes.LanreTor_S, 11, 10) Then

            ' Text that is not numeric, or longer than 11 digits with LanreTor_S or 10 without,
            ' cannot be a customer code, so the customer is reset to none. For example,
            ' "12345678901" has 11 digits and is reset when LanreTor_S is off.
            DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Ordem_Cli_For = 0
            ' CType("0", Long) yields 0 as a Long, the same value Seta_Cliente treats as no
            ' customer.
            DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Codigo_Cli_For = CType("0", Long)

        End If

        ' Pushes the box text into its bound source now rather than waiting for the binding's own
        ' trigger, so the comparison below sees what was just typed.
        Cliente_Busca.GetBindingExpression(TextBox.TextProperty).UpdateSource()

        'Se a busca for digitada manualmente, o cliente é localizado
        If Tela_Pai.Controlador.Controlador_Cli_For.Linha.Codigo <>
                DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Codigo_Cli_For Then
            ' Zeroing the ordem sends Seta_Cliente into its by-codigo branch. For example, typing
            ' 152 while the loaded row has code 87 calls Seta_Cliente(0, 152); text reset to code
            ' 0 above calls Seta_Cliente(0, 0) and clears the customer.
            DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Ordem_Cli_For = 0
            Seta_Cliente(DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Ordem_Cli_For,
                         DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Codigo_Cli_For)
        End If

    End Sub

    ''' <summary>
    ''' Clearing _Buscando_Cli_For first re-enables LostFocus resolution even when the search was
    ''' cancelled. A cancel or an empty selection clears the controller's customer ordem, codigo and
    ''' name without reloading Controlador_Cli_For; a selection goes through Seta_Cliente so the
    ''' debt check and messages run.
    ''' </summary>
    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa1(Cancelado As Boolean, Entidade_Selecionada As View_Cli_For_Movimento) Handles _Pesquisa_Cliente.Terminou_Pesquisa

        'Coloca o controlador em "Busca Digitada" para proceder com a próxima iteração
        'Da forma que a essa pronto para executar uma pesquisa
        _Buscando_Cli_For = False

        'Se a busca foi cancelada
        If Cancelado = True OrElse Entidade_Selecionada Is Nothing Then

            DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Ordem_Cli_For = 0
            DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Codigo_Cli_For = CType("0", Long)
            DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Nome_Cli_For = String.Empty
        Else
            'Se a busca teve um resultado (Se o item foi selecionado)
            Seta_Cliente(Entidade_Selecionada.Ordem, Entidade_Selecionada.Codigo)
        End If
    End Sub

    ''' <summary>
    ''' Looks up by ordem when it is non-zero, by codigo when only ordem is 0, and starts an empty
    ''' customer row when both are 0; a failed lookup also starts an empty row and zeroes the
    ''' fields. The final copy then reads from whatever row Controlador_Cli_For holds, so callers
    ''' get one consistent result whichever branch ran.
    ''' </summary>
    Public Sub Seta_Cliente(Ordem As Long, Codigo As Long)

        'Procura o Cliente
        If Ordem = 0 AndAlso Codigo = 0 Then
            Tela_Pai.Controlador.Controlador_Cli_For.Nova_Linha()
            DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Ordem_Cli_For = 0
            DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Codigo_Cli_For = CType("0", Long)
            DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Nome_Cli_For = String.Empty
        ElseIf Ordem = 0 Then
            ' EXIBIR_INFORMACAO_CLIENTE_COM_DEBITO from the screen configuration is passed into
            ' the lookup along with the code.
            If Not Tela_Pai.Controlador.Controlador_Cli_For.Acha1_Movimento_Codigo(Codigo, False, Tela_Pai.Controlador.Controlador_Configuracao.EXIBIR_INFORMACAO_CLIENTE_COM_DEBITO, 0, False) Then
                Tela_Pai.Controlador.Controlador_Cli_For.Nova_Linha()
                DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Ordem_Cli_For = 0
                DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Codigo_Cli_For = CType("0", Long)
                DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Nome_Cli_For = String.Empty
            End If
        Else
            ' Same lookup keyed by ordem, with an extra True argument compared with the by-codigo
            ' call.
            If Not Tela_Pai.Controlador.Controlador_Cli_For.Acha1_Movimento_Ordem(Ordem, False, Tela_Pai.Controlador.Controlador_Configuracao.EXIBIR_INFORMACAO_CLIENTE_COM_DEBITO, 0, False, True) Then
                Tela_Pai.Controlador.Controlador_Cli_For.Nova_Linha()
                DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Ordem_Cli_For = 0
                DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Codigo_Cli_For = CType("0", Long)
                DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Nome_Cli_For = String.Empty
            End If
        End If


        ' Contas_Atrasadas is read from the row just loaded. For example, with
        ' NAO_PERMITE_EMISSAO_OS_CLIENTE_COM_DEBITO on and 2 overdue bills, the dialog is shown
        ' and the customer is dropped; with 0 overdue bills the customer is accepted.
        If Tela_Pai.Controlador.Controlador_Configuracao.NAO_PERMITE_EMISSAO_OS_CLIENTE_COM_DEBITO AndAlso Tela_Pai.Controlador.Controlador_Cli_For.Contas_Atrasadas > 0 Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Essa tela está configurada para não emitir O.S. para clientes com contas em atraso.",
                           Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Cliente_Busca, Nothing, "", TextAlignment.Center, False, True, False)

            ' Clearing the box and the row keeps the refused customer off the order;
            ' Linha.Ordem_Cli_For on the parent controller is zeroed as well.
            Cliente_Busca.Text = ""
            Tela_Pai.Controlador.Controlador_Cli_For.Nova_Linha()
            Tela_Pai.Controlador.Linha.Ordem_Cli_For = 0

        Else

            ' Copies ordem, codigo and name of the loaded row into the screen controller, so the
            ' bound fields and later LostFocus comparisons see the resolved customer.
            DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Ordem_Cli_For = Tela_Pai.Controlador.Controlador_Cli_For.Linha.Ordem
            DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Codigo_Cli_For = Tela_Pai.Controlador.Controlador_Cli_For.Linha.Codigo
            DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Nome_Cli_For = Tela_Pai.Controlador.Controlador_Cli_For.Linha.Nome
            ' Messages are shown only for an accepted customer, after its data has been copied.
            Exibir_Mensagens_Cli_For()

        End If

    End Sub

    ''' <summary>
    ''' Returns early when the controller, its customer controller or its row is missing. Otherwise
    ''' it shows Texto_Venda in a modal when that text is not empty, and a second modal when the
    ''' customer is Bloqueado, so both can appear for one customer.
    ''' </summary>
    Protected Sub Exibir_Mensagens_Cli_For()

        If Tela_Pai.Controlador Is Nothing OrElse Tela_Pai.Controlador.Controlador_Cli_For Is Nothing OrElse Tela_Pai.Controlador.Controlador_Cli_For.Linha Is Nothing Then
            Exit Sub
        End If

        'Exibe mensagem de texto de exibição
        If Not Tela_Pai.Controlador.Controlador_Cli_For.Linha.Texto_Venda = "" Then
            Dialogo_Modal.Mostrar("Texto de Exibição", Tela_Pai.Controlador.Controlador_Cli_For.Linha.Texto_Venda, Produto_Busca,
                                  Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Pequeno)
        End If

        'Se o cliente estiver bloqueado exibe uma mensagem e não permite a seleção dele
        If Tela_Pai.Controlador.Controlador_Cli_For.Linha.Bloqueado Then
            Dialogo_Modal.Mostrar("Cliente Bloqueado", "Atenção, esse Cliente está bloqueado e não será possível gravar a Ordem de Serviço", B_Adicionar_Cliente,
                                  Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Pequeno)
        End If

    End Sub

    ''' <summary>
    ''' Any edit to the product box clears its warning and error texts, so a rejection shown earlier
    ''' does not remain beside new input.
    ''' </summary>
    Private Sub Produto_Busca_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Produto_Busca.TextChanged

        Produto_Busca.Mensagem_Atencao = ""
        Produto_Busca.Mensagem_Erro = ""

    End Sub

    ''' <summary>
    ''' A new product search popup is built on every click and assigned to the WithEvents field, so
    ''' its Terminou_Pesquisa reaches _Pesquisa_Prod_Serv_Terminou_Pesquisa. Tipo_Servico is
    ''' switched off after construction so the list starts without services.
    ''' </summary>
    Private Sub Produto_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Produto_Busca.Clicou_Lupa

        'Instancia a tela de pesquisa de Produto/Serviço ao clicar na lupa
        _Pesquisa_Prod_Serv = New Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)("Produtos - Busca",
                       {"Busca_Simples_ProdServ", "Busca_Media_ProdServ", "Busca_Completa_ProdServ"},
           "Estilo_Expander_Busca_Movimento",
           "Estilo_Borda_Externa_Movimento",
           "Nome",
           New Tela_ProdServ_Busca_Filtro(),
           Nothing, Nothing, False, False,
           New UC_ProdServ_Filtro_Texto_Adicional(),
           "",
           "Últimos Acessados",
           Nothing, True, Nothing, False,
           Ambiente.Versao_Shop.Versao_5,
           New Classe_ProdServ(False, False),
           Nothing, Nothing, "", Nothing)

        'Troca o filtro padrão estabelecido na inicialização (Prod_Serv_Filtro) do objeto de busca para a busca por Produtos
        _Pesquisa_Prod_Serv.Controlador.Controlador_Filtro.Tipo_Servico = False

        'Configurações para alterar foto ao mudar o template
        AddHandler _Pesquisa_Prod_Serv.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                             ' As in the customer search, the lambda reads the
                                                             ' field at the moment the template changes; photos
                                                             ' are searched only in "Busca_Completa_ProdServ".
                                                             _Pesquisa_Prod_Serv.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_ProdServ"
                                                         End Sub

        'Indica que a busca por Produto/Serviço está sendo realizada
        _Buscando_Prod_Serv = True

        'Abre a pesquisa
        _Pesquisa_Prod_Serv.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Combo_Produto_Sem_Cadastro,
                                          Produto_Busca.Text, New Thickness(30, 45, 30, 45), Produto_Busca, False, False, True, True, True)

    End Sub

    ''' <summary>
    ''' Resolves a typed product when the box loses focus, except during a popup search or while
    ''' Tela_Pai.Editando is set. Empty text unlinks the product. Text that differs from
    ''' Codigo_Prod_Serv becomes the new codigo and is looked up; for example, "A100" replacing
    ''' "A90" calls Seta_Prod_Serv(Nothing, "A100").
    ''' </summary>
    Private Sub Produto_Busca_LostFocus(sender As Object, e As RoutedEventArgs) Handles Produto_Busca.LostFocus

        'Trata o lost focus ao clicar na lista usando o mouse
        If _Buscando_Prod_Serv = True Then
            ' The product popup is still open; its Terminou_Pesquisa handler sets the product
            ' instead.
            Exit Sub
        End If

        If Tela_Pai.Editando Then
            Exit Sub
        End If


        ' Holds the box text so the comparison and the assignment below use the same value.
        Dim Produto_Busca_Temp As String

        If Produto_Busca.Text.Trim.Length = 0 Then
            ' Comparing a Nothing ordem with 0 gives Nothing, which If treats as False, so the
            ' name is cleared only when an ordem is set and not 0.
            If DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Ordem_Prod_Serv <> 0 Then DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Nome_Prod_Serv = ""

            ' After this block Codigo_Prod_Serv is "", so empty text then equals it and no lookup
            ' follows.
            DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Linha.Ordem_Prod_Serv = CType(Nothing, Integer?)
            DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Ordem_Prod_Serv = CType(Nothing, Long?)
            DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Codigo_Prod_Serv = ""
        End If

        'Trata a mudança de busca ao clicar nos botões ao invés de escrever na busca
        Produto_Busca_Temp = Produto_Busca.Text

        ' Unchanged text skips the lookup, so tabbing through an already resolved product does not
        ' query it again.
        If Not Produto_Busca_Temp = DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Codigo_Prod_Serv Then

            ' The ordem is cleared first so Seta_Prod_Serv takes its by-codigo branch with the
            ' typed text.
            DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Ordem_Prod_Serv = CType(Nothing, Long?)
            DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Codigo_Prod_Serv = Produto_Busca_Temp

            Seta_Prod_Serv(DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Ordem_Prod_Serv,
                           DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Codigo_Prod_Serv)
        End If

    End Sub

    ''' <summary>
    ''' Clears _Buscando_Prod_Serv first so typed resolution works again. Unlike the customer
    ''' search, a cancel leaves the current product untouched. A selected service is refused with a
    ''' dialog and an error on the box; any other selection is written straight into the controller
    ''' and its line without a second lookup.
    ''' </summary>
    Private Sub _Pesquisa_Prod_Serv_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Prod_Serv_Busca) Handles _Pesquisa_Prod_Serv.Terminou_Pesquisa

        'Coloca o controlador em "Busca Digitada" para proceder com a próxima iteração
        'Da forma que a essa pronto para executar uma pesquisa
        _Buscando_Prod_Serv = False

        'Se a busca foi cancelada

        If Cancelado = True Then
            Exit Sub
        End If

        ' The selected entry's Tipo is compared with the code Ler_Codigo reads for the Servico
        ' value of Tipos_Prod_Serv.
        If Entidade_Selecionada.Tipo = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico) Then
            Dim Mensagem_Aviso = "Não é possível lançar serviços para Ordens de Serviço."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", Mensagem_Aviso,
                           Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Produto_Busca, Nothing, "", TextAlignment.Center, False, True, False)
            ' The error text stays on the box until its text changes or the user types in the
            ' free-text combo.
            Produto_Busca.Mensagem_Erro = Mensagem_Aviso
        Else
            'Se a busca teve um resultado (Se o item foi selecionado)
            DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Linha.Ordem_Prod_Serv = Entidade_Selecionada.Ordem
            DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Ordem_Prod_Serv = Entidade_Selecionada.Ordem
            DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Codigo_Prod_Serv = Entidade_Selecionada.Codigo
            DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Nome_Prod_Serv = Entidade_Selecionada.Nome
        End If

    End Sub

    ''' <summary>
    ''' Uses the ordem when it has a value, otherwise the codigo; a Nothing ordem with codigo "" or
    ''' "0" simply clears the product. A failed lookup also clears ordem, codigo and name. After
    ''' every branch the Tipo of Controlador_Prod_Serv.Linha is checked, and a service is cleared
    ''' again with a dialog and an error on the box.
    ''' </summary>
    Public Sub Seta_Prod_Serv(Ordem As Long?, Codigo As String)

        'Procura o Produto/Serviço
        If Ordem Is Nothing AndAlso {"", "0"}.Contains(Codigo) Then
            DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Ordem_Prod_Serv = CType(Nothing, Long?)
            DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Linha.Ordem_Prod_Serv =
                CType(Nothing, Integer?)
            DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Codigo_Prod_Serv = ""
            DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Nome_Prod_Serv = String.Empty
        ElseIf Ordem Is Nothing Then
            ' Acha1 with the code string; on success Controlador_Prod_Serv.Linha holds the product
            ' whose fields are copied below.
            If Not DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Controlador_Prod_Serv.Acha1(Codigo, False) Then
                DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Linha.Ordem_Prod_Serv =
                    CType(Nothing, Integer?)
                DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Ordem_Prod_Serv = CType(Nothing, Long?)
                DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Codigo_Prod_Serv = ""
                DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Nome_Prod_Serv = String.Empty
            Else
                DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Ordem_Prod_Serv =
                    DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Controlador_Prod_Serv.Linha.Ordem
                DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Linha.Ordem_Prod_Serv =
                    DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Controlador_Prod_Serv.Linha.Ordem
                DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Codigo_Prod_Serv =
                    DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Controlador_Prod_Serv.Linha.Codigo
                DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Nome_Prod_Serv =
                    DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Controlador_Prod_Serv.Linha.Nome
                ' A registered product replaces any free-text name that Produto_Nome_LostFocus
                ' stored in Linha.Nome_Prod_Serv, so that name is blanked.
                DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Linha.Nome_Prod_Serv = ""
            End If
        Else
            ' Acha1 with the ordem value; the copy on success mirrors the by-codigo branch.
            If Not DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Controlador_Prod_Serv.Acha1(Ordem.Value, False) Then
                DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Linha.Ordem_Prod_Serv =
                    CType(Nothing, Integer?)
                DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Ordem_Prod_Serv = CType(Nothing, Long?)
                DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Codigo_Prod_Serv = ""
                DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Nome_Prod_Serv = String.Empty
            Else
                DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Ordem_Prod_Serv =
                    DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Controlador_Prod_Serv.Linha.Ordem
                DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Linha.Ordem_Prod_Serv =
                    DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Controlador_Prod_Serv.Linha.Ordem
                DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Codigo_Prod_Serv =
                    DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Controlador_Prod_Serv.Linha.Codigo
                DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Nome_Prod_Serv =
                    DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Controlador_Prod_Serv.Linha.Nome
                ' As in the by-codigo branch, the free-text name is blanked once a registered
                ' product is linked.
                DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Linha.Nome_Prod_Serv = ""
            End If
        End If

        ' For example, if the row just found has the Servico type code, ordem, codigo and name are
        ' all cleared again and the dialog below is shown, so no service can remain on the order
        ' line.
        If DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Controlador_Prod_Serv.Linha.Tipo =
            JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico) Then

            DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Linha.Ordem_Prod_Serv =
                CType(Nothing, Integer?)
            DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Ordem_Prod_Serv = CType(Nothing, Long?)
            DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Codigo_Prod_Serv = ""
            DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Nome_Prod_Serv = String.Empty

            Dim Mensagem_Aviso = "Não é possível lançar serviços para Ordens de Serviço."
            ' The dialog is shown over Tela_Em_si_geral, with Produto_Busca passed to it.
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_si_geral, "Atenção", Mensagem_Aviso,
                           Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Produto_Busca, Nothing, "", TextAlignment.Center, False, True, False)
            ' Marks the product box with the same text shown in the dialog;
            ' Produto_Busca_TextChanged clears it on the next edit.
            Produto_Busca.Mensagem_Erro = Mensagem_Aviso
        End If

    End Sub

    ''' <summary>
    ''' Stores a product without registration: when the combo has non-blank text and no registered
    ''' ordem is linked, the text is pushed to its binding, the registered product fields are
    ''' cleared and the typed text becomes the line's Nome_Prod_Serv. For example, "Parafuso" with
    ''' no ordem is stored as the name; "  " does nothing.
    ''' </summary>
    Private Sub Produto_Nome_LostFocus(sender As Object, e As RoutedEventArgs) Handles Combo_Produto_Sem_Cadastro.LostFocus

        If Combo_Produto_Sem_Cadastro.Text.Trim.Length > 0 AndAlso Not DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Ordem_Prod_Serv.HasValue Then
            ' Forces the combo text into its bound source now, before the line name is set from
            ' the same text.
            Combo_Produto_Sem_Cadastro.GetBindingExpression(ComboBox.TextProperty).UpdateSource()

            DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Ordem_Prod_Serv = CType(Nothing, Long?)
            DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Codigo_Prod_Serv = ""
            DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Linha.Ordem_Prod_Serv = CType(Nothing, Integer?)
            DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Linha.Nome_Prod_Serv = Combo_Produto_Sem_Cadastro.Text
        End If

    End Sub

    ''' <summary>
    ''' Runs only when detail 1 is shown (EXIBIR_DETALHE1) and configured to search
    ''' (DETALHE_1_FAZER_BUSCA); if either is off, the button and border keep their current
    ''' visibility. Otherwise they are shown only when Existe_OS_Detalhe finds an order with the
    ''' typed value.
    ''' </summary>
    Private Sub Detalhe_1_Text_LostFocus(sender As Object, e As RoutedEventArgs) Handles Detalhe_1_Text.LostFocus

        If Not DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Configuracao_Geral.EXIBIR_DETALHE1 Then
            Exit Sub
        End If

        ' The screen configuration is cast to Classe_Saida_Tela_Ordem_Servico_Configuracoes to
        ' reach the per-detail search switch.
        If Not DirectCast(Tela_Pai.Controlador.Controlador_Configuracao, Classe_Saida_Tela_Ordem_Servico_Configuracoes).DETALHE_1_FAZER_BUSCA Then
            Exit Sub
        End If

        ' Showing the search button only when a match exists means B_Pesquisar_Detalhe1_Click
        ' normally opens on a value known to have results.
        If DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Existe_OS_Detalhe(Classe_Saida_Tela_Ordem_Servico.Detalhes_OS.Detalhe_1, Detalhe_1_Text.Text) Then

            Visibilidade.SetVisibilidade_Atual(B_Pesquisar_Detalhe1, Visibility.Visible)
            Visibilidade.SetVisibilidade_Atual(Borda_Detalhe1, Visibility.Visible)

        Else

            Visibilidade.SetVisibilidade_Atual(B_Pesquisar_Detalhe1, Visibility.Collapsed)
            Visibilidade.SetVisibilidade_Atual(Borda_Detalhe1, Visibility.Collapsed)

        End If

    End Sub

    ''' <summary>
    ''' Same as detail 1, using EXIBIR_DETALHE2, DETALHE_2_FAZER_BUSCA, B_Pesquisar_Detalhe2 and
    ''' Borda_Detalhe2.
    ''' </summary>
    Private Sub Detalhe_2_Text_LostFocus(sender As Object, e As RoutedEventArgs) Handles Detalhe_2_Text.LostFocus

        If Not DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Configuracao_Geral.EXIBIR_DETALHE2 Then
            Exit Sub
        End If

        If Not DirectCast(Tela_Pai.Controlador.Controlador_Configuracao, Classe_Saida_Tela_Ordem_Servico_Configuracoes).DETALHE_2_FAZER_BUSCA Then
            Exit Sub
        End If

        If DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Existe_OS_Detalhe(Classe_Saida_Tela_Ordem_Servico.Detalhes_OS.Detalhe_2, Detalhe_2_Text.Text) Then

            Visibilidade.SetVisibilidade_Atual(B_Pesquisar_Detalhe2, Visibility.Visible)
            Visibilidade.SetVisibilidade_Atual(Borda_Detalhe2, Visibility.Visible)

        Else

            Visibilidade.SetVisibilidade_Atual(B_Pesquisar_Detalhe2, Visibility.Collapsed)
            Visibilidade.SetVisibilidade_Atual(Borda_Detalhe2, Visibility.Collapsed)

        End If

    End Sub

    ''' <summary>
    ''' Same as detail 1, using EXIBIR_DETALHE3, DETALHE_3_FAZER_BUSCA, B_Pesquisar_Detalhe3 and
    ''' Borda_Detalhe3.
    ''' </summary>
    Private Sub Detalhe_3_Text_LostFocus(sender As Object, e As RoutedEventArgs) Handles Detalhe_3_Text.LostFocus

        If Not DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Configuracao_Geral.EXIBIR_DETALHE3 Then
            Exit Sub
        End If

        If Not DirectCast(Tela_Pai.Controlador.Controlador_Configuracao, Classe_Saida_Tela_Ordem_Servico_Configuracoes).DETALHE_3_FAZER_BUSCA Then
            Exit Sub
        End If

        If DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Existe_OS_Detalhe(Classe_Saida_Tela_Ordem_Servico.Detalhes_OS.Detalhe_3, Detalhe_3_Text.Text) Then

            Visibilidade.SetVisibilidade_Atual(B_Pesquisar_Detalhe3, Visibility.Visible)
            Visibilidade.SetVisibilidade_Atual(Borda_Detalhe3, Visibility.Visible)

        Else

            Visibilidade.SetVisibilidade_Atual(B_Pesquisar_Detalhe3, Visibility.Collapsed)
            Visibilidade.SetVisibilidade_Atual(Borda_Detalhe3, Visibility.Collapsed)
        End If

    End Sub

    ''' <summary>
    ''' Same as detail 1, using EXIBIR_DETALHE4, DETALHE_4_FAZER_BUSCA, B_Pesquisar_Detalhe4 and
    ''' Borda_Detalhe4.
    ''' </summary>
    Private Sub Detalhe_4_Text_LostFocus(sender As Object, e As RoutedEventArgs) Handles Detalhe_4_Text.LostFocus

        If Not DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Configuracao_Geral.EXIBIR_DETALHE4 Then
            Exit Sub
        End If

        If Not DirectCast(Tela_Pai.Controlador.Controlador_Configuracao, Classe_Saida_Tela_Ordem_Servico_Configuracoes).DETALHE_4_FAZER_BUSCA Then
            Exit Sub
        End If

        If DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Existe_OS_Detalhe(Classe_Saida_Tela_Ordem_Servico.Detalhes_OS.Detalhe_4, Detalhe_4_Text.Text) Then

            Visibilidade.SetVisibilidade_Atual(B_Pesquisar_Detalhe4, Visibility.Visible)
            Visibilidade.SetVisibilidade_Atual(Borda_Detalhe4, Visibility.Visible)

        Else

            Visibilidade.SetVisibilidade_Atual(B_Pesquisar_Detalhe4, Visibility.Collapsed)
            Visibilidade.SetVisibilidade_Atual(Borda_Detalhe4, Visibility.Collapsed)
        End If

    End Sub

    ''' <summary>
    ''' Same as detail 1, using EXIBIR_DETALHE5, DETALHE_5_FAZER_BUSCA, B_Pesquisar_Detalhe5 and
    ''' Borda_Detalhe5.
    ''' </summary>
    Private Sub Detalhe_5_Text_LostFocus(sender As Object, e As RoutedEventArgs) Handles Detalhe_5_Text.LostFocus

        If Not DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Configuracao_Geral.EXIBIR_DETALHE5 Then
            Exit Sub
        End If

        If Not DirectCast(Tela_Pai.Controlador.Controlador_Configuracao, Classe_Saida_Tela_Ordem_Servico_Configuracoes).DETALHE_5_FAZER_BUSCA Then
            Exit Sub
        End If

        If DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Existe_OS_Detalhe(Classe_Saida_Tela_Ordem_Servico.Detalhes_OS.Detalhe_5, Detalhe_5_Text.Text) Then

            Visibilidade.SetVisibilidade_Atual(B_Pesquisar_Detalhe5, Visibility.Visible)
            Visibilidade.SetVisibilidade_Atual(Borda_Detalhe5, Visibility.Visible)

        Else

            Visibilidade.SetVisibilidade_Atual(B_Pesquisar_Detalhe5, Visibility.Collapsed)
            Visibilidade.SetVisibilidade_Atual(Borda_Detalhe5, Visibility.Collapsed)
        End If

    End Sub

    ''' <summary>
    ''' Same as detail 1, using EXIBIR_DETALHE6, DETALHE_6_FAZER_BUSCA, B_Pesquisar_Detalhe6 and
    ''' Borda_Detalhe6.
    ''' </summary>
    Private Sub Detalhe_6_Text_LostFocus(sender As Object, e As RoutedEventArgs) Handles Detalhe_6_Text.LostFocus

        If Not DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Configuracao_Geral.EXIBIR_DETALHE6 Then
            Exit Sub
        End If

        If Not DirectCast(Tela_Pai.Controlador.Controlador_Configuracao, Classe_Saida_Tela_Ordem_Servico_Configuracoes).DETALHE_6_FAZER_BUSCA Then
            Exit Sub
        End If

        If DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Existe_OS_Detalhe(Classe_Saida_Tela_Ordem_Servico.Detalhes_OS.Detalhe_6, Detalhe_6_Text.Text) Then

            Visibilidade.SetVisibilidade_Atual(B_Pesquisar_Detalhe6, Visibility.Visible)
            Visibilidade.SetVisibilidade_Atual(Borda_Detalhe6, Visibility.Visible)

        Else

            Visibilidade.SetVisibilidade_Atual(B_Pesquisar_Detalhe6, Visibility.Collapsed)
            Visibilidade.SetVisibilidade_Atual(Borda_Detalhe6, Visibility.Collapsed)
        End If

    End Sub

    ''' <summary>
    ''' Same as detail 1, using EXIBIR_DETALHE7, DETALHE_7_FAZER_BUSCA, B_Pesquisar_Detalhe7 and
    ''' Borda_Detalhe7.
    ''' </summary>
    Private Sub Detalhe_7_Text_LostFocus(sender As Object, e As RoutedEventArgs) Handles Detalhe_7_Text.LostFocus

        If Not DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Configuracao_Geral.EXIBIR_DETALHE7 Then
            Exit Sub
        End If

        If Not DirectCast(Tela_Pai.Controlador.Controlador_Configuracao, Classe_Saida_Tela_Ordem_Servico_Configuracoes).DETALHE_7_FAZER_BUSCA Then
            Exit Sub
        End If

        If DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Existe_OS_Detalhe(Classe_Saida_Tela_Ordem_Servico.Detalhes_OS.Detalhe_7, Detalhe_7_Text.Text) Then

            Visibilidade.SetVisibilidade_Atual(B_Pesquisar_Detalhe7, Visibility.Visible)
            Visibilidade.SetVisibilidade_Atual(Borda_Detalhe7, Visibility.Visible)

        Else

            Visibilidade.SetVisibilidade_Atual(B_Pesquisar_Detalhe7, Visibility.Collapsed)
            Visibilidade.SetVisibilidade_Atual(Borda_Detalhe7, Visibility.Collapsed)
        End If

    End Sub

    ''' <summary>
    ''' Same as detail 1, using EXIBIR_DETALHE8, DETALHE_8_FAZER_BUSCA, B_Pesquisar_Detalhe8 and
    ''' Borda_Detalhe8.
    ''' </summary>
    Private Sub Detalhe_8_Text_LostFocus(sender As Object, e As RoutedEventArgs) Handles Detalhe_8_Text.LostFocus

        If Not DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Configuracao_Geral.EXIBIR_DETALHE8 Then
            Exit Sub
        End If

        If Not DirectCast(Tela_Pai.Controlador.Controlador_Configuracao, Classe_Saida_Tela_Ordem_Servico_Configuracoes).DETALHE_8_FAZER_BUSCA Then
            Exit Sub
        End If

        If DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Existe_OS_Detalhe(Classe_Saida_Tela_Ordem_Servico.Detalhes_OS.Detalhe_8, Detalhe_8_Text.Text) Then

            Visibilidade.SetVisibilidade_Atual(B_Pesquisar_Detalhe8, Visibility.Visible)
            Visibilidade.SetVisibilidade_Atual(Borda_Detalhe8, Visibility.Visible)

        Else

            Visibilidade.SetVisibilidade_Atual(B_Pesquisar_Detalhe8, Visibility.Collapsed)
            Visibilidade.SetVisibilidade_Atual(Borda_Detalhe8, Visibility.Collapsed)

        End If

    End Sub

    ''' <summary>
    ''' Raised by the import screen last assigned to _Tela_Importa_OS. All eight details of the
    ''' chosen order are copied into the current line, including empty ones and those whose field is
    ''' hidden, so anything typed in those fields is overwritten.
    ''' </summary>
    Private Sub _Tela_Importa_OS_Copiar_Detalhes_OS(args As Copiar_Detalhes_OS_EventArgs) Handles _Tela_Importa_OS.Copiar_Detalhes_OS

        DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Linha.Detalhe_1 = args.OS_Selecionada.Detalhe_1
        DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Linha.Detalhe_2 = args.OS_Selecionada.Detalhe_2
        DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Linha.Detalhe_3 = args.OS_Selecionada.Detalhe_3
        DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Linha.Detalhe_4 = args.OS_Selecionada.Detalhe_4
        DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Linha.Detalhe_5 = args.OS_Selecionada.Detalhe_5
        DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Linha.Detalhe_6 = args.OS_Selecionada.Detalhe_6
        DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Linha.Detalhe_7 = args.OS_Selecionada.Detalhe_7
        DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Linha.Detalhe_8 = args.OS_Selecionada.Detalhe_8

    End Sub

    ''' <summary>The customer registered from here becomes the order's customer.</summary>
    Private Sub Cli_For_Gravou_Cli_For(Cli_For As Cli_For)
        ' Passing the saved Ordem makes Seta_Cliente search by ordem when it is non-zero, so the
        ' debt check and the customer messages also run for a customer registered here.
        Seta_Cliente(Cli_For.Ordem, Cli_For.Codigo)
    End Sub

    Private Sub Cli_For_Cadastro_Fechou_Tela()
        ' Runs whenever the registration screen closes, whether or not a customer was saved,
        ' returning the user to the customer box.
        Cliente_Busca.Focus()
    End Sub

    ''' <summary>The product registered from here becomes the order's product.</summary>
    Private Sub Cli_For_Prod_Serv_Gravou_Prod_Serv(Prod_Serv As Prod_Serv)
        ' The saved product goes through Seta_Prod_Serv, so a service registered from here is
        ' still refused by its type check.
        Seta_Prod_Serv(Prod_Serv.Ordem, Prod_Serv.Codigo)
    End Sub

    Private Sub Cli_For_Prod_Serv_Cadastro_Fechou_Tela()
        ' Runs whenever the product registration screen closes, saved or not, returning the user
        ' to the product box.
        Produto_Busca.Focus()
    End Sub

    ''' <summary>
    ''' Declared with an explicit signature to implement INotifyPropertyChanged;
    ''' Envia_Propriedade_Alterada is the only place in this class that raises it.
    ''' </summary>
    Event PropertyChanged(ByVal obj As Object, ByVal args As System.ComponentModel.PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    Sub Envia_Propriedade_Alterada(ByVal Nome As String)
        ' Raises the event with this control as sender; the name passed must match a public
        ' property exactly, or bindings will not refresh.
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(Nome))
    End Sub

#End Region

End Class
