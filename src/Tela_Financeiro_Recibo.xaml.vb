' Drives a WPF screen for issuing and printing payment or receipt vouchers, with a
' Classe_Financeiro_Recibos controller as its data context and owner of the current Linha. The
' screen forwards paging, clearing and printing to the controller and writes a log entry for each
' print. Clicking a magnifier opens a client or supplier search, depending on
' Tipo_Empresa_Fornecedor. The chosen entity's data is then copied into Linha. _Tela_Origem, set
' at construction, chooses the log screen, and Controlador.Obriga_Imprimir decides whether Escape
' may close the screen.
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util
Imports S9_Classes
Imports S9_Funcoes

Public Class Tela_Financeiro_Recibo
    Inherits JaltaRioTela_Acoplavel


    ''' <summary>
    ''' Screen identifier passed to the F1 help; it defaults to the pay/receive value and only the
    ''' first constructor switches it to the supplier variant.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs
        Get
            Return _Tela_Enum
        End Get
    End Property
    Dim _Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.Financeiro_Recibo_PagarReceber

    ''' <summary>
    ''' Hides the base class event; it is raised only by the cancel button, after the hide animation
    ''' finishes, so subscribers never see it while the screen is still visible.
    ''' </summary>
    Shadows Event Fechou_Tela()

    ''' <summary>
    ''' Shared by every handler and bound as DataContext by Inicializa_Controlador; most members
    ''' dereference it, so it must be set before the screen handles input.
    ''' </summary>
    Public WithEvents Controlador As Classe_Financeiro_Recibos
    ''' <summary>
    ''' WithEvents makes the Terminou_Pesquisa handler follow whichever instance is assigned last;
    ''' each magnifier click replaces it with a new search.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

    ''' <summary>
    ''' Decides which log screen Monta_Log writes to; it comes either from the constructor argument
    ''' or from the controller's own Tela_Origem.
    ''' </summary>
    Dim _Tela_Origem As S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem

    ''' <summary>
    ''' Builds a fresh controller from the flags. If an existing controller is passed, it replaces
    ''' the fresh one, but _Tela_Origem keeps the Tela_Origem argument, because
    ''' Inicializa_Controlador is called with False.
    ''' </summary>
    Sub New(Tela_Origem As Enumerador.Financeiro.Tela_De_Origem, Empresa_Fornecedor As Boolean, Optional Editavel As Boolean = False, Optional Tela_Principal_Acoplavel As Boolean = False, Optional Avulso As Boolean = False, Optional Controlador As Classe_Financeiro_Recibos = Nothing, Optional Obriga_Imprimir As Boolean = False)

        ' Delegating to the other constructor must come first, since VB only allows a constructor
        ' chain as the first statement; it also runs InitializeComponent.
        MyClass.New(New Classe_Financeiro_Recibos(Tela_Origem, Empresa_Fornecedor, False, Tela_Principal_Acoplavel, Editavel, Avulso, Obriga_Imprimir))
        If Empresa_Fornecedor Then
            _Tela_Enum = Enumerador.Tela_Origem_Logs.Financeiro_Recibo_PagarReceber_Fornecedor
        End If
        _Tela_Origem = Tela_Origem
        If Controlador IsNot Nothing Then
            Inicializa_Controlador(Controlador, False)
        End If
    End Sub
    ''' <summary>
    ''' Main constructor: loads the XAML, binds the controller and attaches the list of open
    ''' accounts, which may be Nothing.
    ''' </summary>
    Sub New(Controlador As Classe_Financeiro_Recibos, Optional Lista_Contas_Em_Aberto As List(Of Financeiro_Contas) = Nothing)
        Me.InitializeComponent()
        Inicializa_Controlador(Controlador)
        Controlador.Lista_Contas_Em_Aberto = Lista_Contas_Em_Aberto

    End Sub

    ''' <summary>
    ''' Tela_Origem_Controlador = False lets a caller keep a _Tela_Origem it has already set; True
    ''' copies the origin from the controller.
    ''' </summary>
    Sub Inicializa_Controlador(Controlador As Classe_Financeiro_Recibos, Optional Tela_Origem_Controlador As Boolean = True)

        Me.Controlador = Controlador
        Me.DataContext = Me.Controlador
        ' A Nothing controller stops construction here, so later handlers can assume Controlador
        ' is set.
        If Me.Controlador Is Nothing Then Throw New Exception("Controlador de Recibo não instanciado.")
        If Tela_Origem_Controlador Then _Tela_Origem = Controlador.Tela_Origem

    End Sub

    ''' <summary>
    ''' Loads a saved voucher by number through the controller. When asked, it also raises a change
    ''' notification for "Reimpressao" so that bindings on that property are re-read.
    ''' </summary>
    Public Sub Abrir_Recibo(Numero_Recibo As Integer, Optional Exibir_Reimpressao_Caso_Exista As Boolean = False)

        Controlador.Acha1(Numero_Recibo, False)
        If Exibir_Reimpressao_Caso_Exista Then
            Controlador.Envia_Propriedade_Alterada("Reimpressao")
        End If

    End Sub

    ''' <summary>
    ''' Handled is set True up front and only reset for unlisted keys. F1, F5, F7, F8 and Escape are
    ''' therefore consumed even when their button is disabled or hidden and nothing runs.
    ''' </summary>
    Private Sub Tela_Recebimento_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True
        Select Case e.Key
            Case Key.F1
                S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)
            Case Key.F7
                If B_Volta_Pagina.IsEnabled AndAlso B_Volta_Pagina.IsVisible Then
                    B_Volta_Pagina_Click()
                End If
            Case Key.F8
                If B_Avanca_Pagina.IsEnabled AndAlso B_Avanca_Pagina.IsVisible Then
                    B_Avanca_Pagina_Click()
                End If
            Case Key.F5
                If B_Limpar_Recibo.IsEnabled AndAlso B_Limpar_Recibo.IsVisible Then
                    B_Limpar_Click()
                End If
            ' With the cancel button visible, Escape acts only if it is enabled. Otherwise Escape
            ' closes the screen unless Obriga_Imprimir is set, which Impressao_Customizada clears.
            Case Key.Escape
                If B_Cancelar_Recibo.IsVisible Then
                    If B_Cancelar_Recibo.IsEnabled Then
                        B_Cancelar_Recibo_Click()
                    End If
                Else
                    If Not Controlador.Obriga_Imprimir Then
                        Me.Fechar()
                    End If
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub

#Region "Paginacao"

    ''' <summary>
    ''' True on the *_Final and *_Inicio buttons asks the controller to jump to the last or first
    ''' page instead of stepping one.
    ''' </summary>
    Private Sub B_Avanca_Pagina_Click() Handles B_Avanca_Pagina.Click
        Controlador.Avanca_Pagina(False)
    End Sub
    Private Sub B_Volta_Pagina_Click() Handles B_Volta_Pagina.Click
        Controlador.Volta_Pagina(False)
    End Sub
    Private Sub B_Avanca_Final_Click(sender As Object, e As RoutedEventArgs) Handles B_Avanca_Final.Click
        Controlador.Avanca_Pagina(True)
    End Sub
    Private Sub B_Volta_Inicio_Click(sender As Object, e As RoutedEventArgs) Handles B_Volta_Inicio.Click
        Controlador.Volta_Pagina(True)
    End Sub

#End Region

#Region "Cancelar Recibo"

    ''' <summary>
    ''' Closes through the hide animation and raises Fechou_Tela from its callback, so listeners run
    ''' after the screen is gone.
    ''' </summary>
    Private Sub B_Cancelar_Recibo_Click() Handles B_Cancelar_Recibo.Click
        Modulo_Animacoes.Ocultar_Tela(Me, _CallBack:=Sub() RaiseEvent Fechou_Tela())
    End Sub

#End Region

#Region "Imprimir"

#Region "Imprimir Padrão"
    ''' <summary>
    ''' Shows a circular wait screen and does all the work in its callback: set where focus returns
    ''' after the report, save the row if needed, log, open the standard report, then hide the wait
    ''' screen.
    ''' </summary>
    Private Sub B_Imprimir_Padrao_Click(sender As Object, e As RoutedEventArgs) Handles B_Imprimir_Padrao.MouseUp
        Try

            Dim Tela_Abertura_Carregamento As New S9_Funcoes.Espera_Circular
            Modulo_Animacoes.Exibir_Tela(Tela_Abertura_Carregamento, Tela_Raiz_Recibo, Tela_Em_Si_Recibo, _Callback:=Sub()

                                                                                                                         S9_Classes.Relatorio.Retorno_Foco = Me.B_Imprimir_Padrao
                                                                                                                         ' The row is saved when the controller reports
                                                                                                                         ' Campos_Disponiveis or when Linha.Ordem is 0. A row
                                                                                                                         ' with a non-zero Ordem and no available fields is
                                                                                                                         ' printed as it stands.
                                                                                                                         If Controlador.Campos_Disponiveis OrElse Controlador.Linha.Ordem = 0 Then
                                                                                                                             Controlador.Gravar_Linha()
                                                                                                                         End If

                                                                                                                         ' Logs before opening the report, so the entry
                                                                                                                         ' records the attempt even if the report step fails
                                                                                                                         ' afterwards.
                                                                                                                         Monta_Log(True)
                                                                                                                         Controlador.Abrir_Relatorio_Padrao()
                                                                                                                         Modulo_Animacoes.Ocultar_Tela(Tela_Abertura_Carregamento)
                                                                                                                     End Sub)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz_Recibo, Tela_Em_Si_Recibo, "Erro", ex.Message, Origem_Botao:=B_Imprimir_Padrao)
        End Try

    End Sub
#End Region
#Region "Imprimir Configurável"
    ''' <summary>
    ''' Same wait-screen pattern as the standard print. The callback logs a custom print and opens
    ''' the layout picker, and the print itself happens only after a layout is chosen.
    ''' </summary>
    Private Sub B_Imprimir_Customizado_Click() Handles B_Imprimir_Configuravel.MouseUp
        Try

            Dim Tela_Abertura_Carregamento As New S9_Funcoes.Espera_Circular
            Modulo_Animacoes.Exibir_Tela(Tela_Abertura_Carregamento, Tela_Raiz_Recibo, Tela_Em_Si_Recibo, _Callback:=Sub()

                                                                                                                         Monta_Log(False)
                                                                                                                         Seleciona_Layout()
                                                                                                                     End Sub)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz_Recibo, Tela_Em_Si_Recibo, "Erro", ex.Message, Origem_Botao:=B_Imprimir_Padrao)
        End Try
    End Sub

    ''' <summary>
    ''' Lists only print layouts whose Tipo_Layout equals the code read for the Recibo layout type.
    ''' It shows Nome, Ordem and Formato_Layout, and reports the choice through Selecionou_Entidade.
    ''' </summary>
    Private Sub Seleciona_Layout()
        Dim Codigo_Generico As String = Ler_Codigo(Enumerador.Layout_Configuravel.Enum_Tipos_Layout.Recibo)
        Dim Busca As New S9_Utilitarios_Dados.Tela_Busca_Basicos(Of Layout_Impressao, Layout_Impressao)(Tela_Raiz_Recibo,
                                                                        Tela_Em_Si_Recibo,
                                                                        "Layout Recibo - Busca",
                                                                        B_Imprimir,
                                                                        Nothing,
                                                                        "",
                                                                        Nothing,
                                                                        Function(F) F.Tipo_Layout = Codigo_Generico,
                                                                        {"Nome", "Ordem", "Formato_Layout"},
                                                                        "",
                                                                        {"Nome"})

        AddHandler Busca.Selecionou_Entidade, AddressOf Busca_Basico_Selecionou_Entidade
    End Sub
    ''' <summary>
    ''' Runs after a layout is picked. It shows and hides the wait screen, and it clears
    ''' Obriga_Imprimir so that Escape can close the screen again.
    ''' </summary>
    Private Sub Impressao_Customizada(Ordem_Layout As Integer, Recibo_Matricial As Boolean)
        Dim Tela_Abertura_Carregamento As New S9_Funcoes.Espera_Circular
        Try

            Modulo_Animacoes.Exibir_Tela(Tela_Abertura_Carregamento, Tela_Raiz_Recibo, Tela_Em_Si_Recibo, _Callback:=Sub()

                                                                                                                         Modulo_Animacoes.Ocultar_Tela(Tela_Abertura_Carregamento)
                                                                                                                         Controlador.Obriga_Imprimir = False
                                                                                                                     End Sub)
        Catch ex As Exception
            Modulo_Animacoes.Ocultar_Tela(Tela_Abertura_Carregamento)
            Dialogo.Exibir(Tela_Raiz_Recibo, Tela_Em_Si_Recibo, "Atenção", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' A Nothing or empty selection does nothing. Otherwise only the first layout is used, and a
    ''' Formato_Layout of "M" makes Recibo_Matricial True; for example, a layout with Ordem 3 and
    ''' format "M" calls Impressao_Customizada(3, True).
    ''' </summary>
    Private Sub Busca_Basico_Selecionou_Entidade(Entidades_Selecionadas As List(Of Layout_Impressao))
        If Entidades_Selecionadas Is Nothing Then Exit Sub
        Dim Layout_Selecionado As Layout_Impressao = Entidades_Selecionadas.FirstOrDefault
        If Layout_Selecionado IsNot Nothing Then
            Impressao_Customizada(Layout_Selecionado.Ordem, Layout_Selecionado.Formato_Layout = "M")
        End If
    End Sub

#End Region

#End Region

#Region "Pesquisa Cliente / Fornecedor"

    ''' <summary>
    ''' On a screen that is not the main docked one, the header's close is cancelled and the screen
    ''' is hidden instead. Unlike the cancel button, this path does not raise Fechou_Tela.
    ''' </summary>
    Private Sub Recibo_Cabecalho_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Recibo_Cabecalho.Antes_Fechar
        If Controlador.Tela_Principal_Acoplavel Then Exit Sub
        e.Cancelar = True
        Modulo_Animacoes.Ocultar_Tela(Me)
    End Sub

    ''' <summary>
    ''' The "received from" search applies only in client mode; in supplier mode the click is
    ''' ignored, and Recibo_Nome_Clicou_Lupa handles the search.
    ''' </summary>
    Private Sub Recibo_Recebi_De_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Recibo_Recebi_De.Clicou_Lupa
        If Controlador.Tipo_Empresa_Fornecedor Then
            Exit Sub
        End If

        Dim Cli_For As New Classe_Cli_For(False, False)

        _Pesquisa_Fornecedor_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Clientes - Busca", {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro", "Nome", New CustomerSupplierSearchFilterView(), Controlador:=Cli_For)

        ' Photos are searched only while the full template Busca_Completa_CliFor is shown. This
        ' line follows later template changes, and the next line sets the starting value from
        ' Layout_Inicial.
        AddHandler _Pesquisa_Fornecedor_Cliente.Alterou_Template, Sub(send, Nome_Template) _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
        _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = (_Pesquisa_Fornecedor_Cliente.Layout_Inicial = "Busca_Completa_CliFor")

        ' The filter is limited to clients, so the search lists no suppliers, employees,
        ' resellers, commission earners or others.
        Cli_For.Controlador_Filtro.Tipo_Cliente = True
        Cli_For.Controlador_Filtro.Tipo_Comissionado = False
        Cli_For.Controlador_Filtro.Tipo_Fornecedor = False
        Cli_For.Controlador_Filtro.Tipo_Funcionario = False
        Cli_For.Controlador_Filtro.Tipo_Outros = False
        Cli_For.Controlador_Filtro.Tipo_Revendedor = False

        ' The host window is captured before the animations and resized only when it is a
        ' JaltaRioJanela_Host.
        Dim Janela As Window = Janela_Responsavel

        ' Two 100-unit animations shrink the screen to the search's minimum size. The height
        ' callback sets the window width and the width callback sets the window height, so the
        ' host window matches only after both finish.
        Modulo_Animacoes.Animar_Altura(Me, Me.ActualHeight, _Pesquisa_Fornecedor_Cliente.Altura_Minima, Nothing, 100, 0, Sub()
                                                                                                                          Me.Height = _Pesquisa_Fornecedor_Cliente.Altura_Minima
                                                                                                                          If TypeOf Janela Is JaltaRioJanela_Host Then
                                                                                                                              Janela.Width = _Pesquisa_Fornecedor_Cliente.Largura_Minima
                                                                                                                          End If
                                                                                                                      End Sub, False)
        ' The search opens inside the width callback at Opacity 0 and is then faded in, so it
        ' appears only once the screen has its new width.
        Modulo_Animacoes.Animar_Largura(Me, Me.ActualWidth, _Pesquisa_Fornecedor_Cliente.Largura_Minima, Nothing, 100, 0, Sub()
                                                                                                                          _Pesquisa_Fornecedor_Cliente.Opacity = 0
                                                                                                                          _Pesquisa_Fornecedor_Cliente.Abrir_Selecao(Tela_Raiz_Recibo, Tela_Em_Si_Recibo, Recibo_Recebi_De, Recibo_Recebi_De.Text, New Thickness, Recibo_Recebi_De, False, True, True, True, True)
                                                                                                                          Extensoes_Opacidade.Exibir(_Pesquisa_Fornecedor_Cliente, 100, 0, Nothing, True)
                                                                                                                          Me.Width = _Pesquisa_Fornecedor_Cliente.Largura_Minima
                                                                                                                          If TypeOf Janela Is JaltaRioJanela_Host Then
                                                                                                                              Janela.Height = _Pesquisa_Fornecedor_Cliente.Altura_Minima
                                                                                                                          End If
                                                                                                                      End Sub, False)

    End Sub
    ''' <summary>
    ''' The screen is restored to Tela_Raiz_Recibo's minimum size before the Cancelado check, so a
    ''' cancelled search still restores the layout.
    ''' </summary>
    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor_Cliente.Terminou_Pesquisa
        Dim Largura_Final As Decimal = 100
        Modulo_Animacoes.Animar_Altura(Me, Me.ActualHeight, Tela_Raiz_Recibo.MinHeight, Nothing, Largura_Final, 0, Sub() Me.Height = Tela_Raiz_Recibo.MinHeight, True)
        Modulo_Animacoes.Animar_Largura(Me, Me.ActualWidth, Tela_Raiz_Recibo.MinWidth, Nothing, Largura_Final, 0, Sub() Me.Width = Tela_Raiz_Recibo.MinWidth, True)

        If Cancelado Then
            Exit Sub
        End If

        ' Supplier mode fills the responsible party's name, document and address. Client mode
        ' fills only Nome_Cli_For; both modes store the entity's Ordem in Ordem_Cli_For.
        If Controlador.Tipo_Empresa_Fornecedor Then
            Controlador.Linha.Nome_Responsavel = CType(Entidade_Selecionada, Cli_For).Nome
            ' An empty Fisica_Juridica takes the CPF. Any value other than the code read for
            ' Fisica takes the CNPJ, and a value equal to that code takes the CPF.
            If CType(Entidade_Selecionada, Cli_For).Fisica_Juridica = "" Then
                Controlador.Linha.CNPJ_CPF = CType(Entidade_Selecionada, Cli_For).CPF
            Else
                Controlador.Linha.CNPJ_CPF = If(CType(Entidade_Selecionada, Cli_For).Fisica_Juridica <> Ler_Codigo(Enumerador.Fisica_Juridica_Cliente.Fisica), CType(Entidade_Selecionada, Cli_For).CNPJ, CType(Entidade_Selecionada, Cli_For).CPF)

            End If

            ' Joins four parts with single spaces and no trimming. For example, "Rua A", "10", an
            ' empty complement and "Centro" give "Rua A 10  Centro", with a double space.
            Controlador.Linha.Endereco = CType(Entidade_Selecionada, Cli_For).Endereco & " " & CType(Entidade_Selecionada, Cli_For).Numero & " " & CType(Entidade_Selecionada, Cli_For).Complemento & " " & CType(Entidade_Selecionada, Cli_For).Bairro
        Else
            Controlador.Linha.Nome_Cli_For = CType(Entidade_Selecionada, Cli_For).Nome
        End If
        Controlador.Linha.Ordem_Cli_For = CType(Entidade_Selecionada, Cli_For).Ordem
    End Sub

    ''' <summary>
    ''' The supplier search applies only when Tipo_Empresa_Fornecedor is True. Its results feed the
    ''' responsible-party fields in Terminou_Pesquisa.
    ''' </summary>
    Private Sub Recibo_Nome_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Recibo_Nome.Clicou_Lupa
        If Controlador.Tipo_Empresa_Fornecedor = False Then
            Exit Sub
        End If

        Dim Cli_For As New Classe_Cli_For(False, False)

        _Pesquisa_Fornecedor_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca", {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro", "Nome", New CustomerSupplierSearchFilterView(), Controlador:=Cli_For)

        AddHandler _Pesquisa_Fornecedor_Cliente.Alterou_Template, Sub(send, Nome_Template) _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
        _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = (_Pesquisa_Fornecedor_Cliente.Layout_Inicial = "Busca_Completa_CliFor")

        ' Unlike the client search, this one gets the screen's current size as its minimum before
        ' the shrink animations start.
        _Pesquisa_Fornecedor_Cliente.MinHeight = Me.ActualHeight
        _Pesquisa_Fornecedor_Cliente.MinWidth = Me.ActualWidth

        ' Mirror of the client filter: only suppliers are listed.
        Cli_For.Controlador_Filtro.Tipo_Cliente = False
        Cli_For.Controlador_Filtro.Tipo_Comissionado = False
        Cli_For.Controlador_Filtro.Tipo_Fornecedor = True
        Cli_For.Controlador_Filtro.Tipo_Funcionario = False
        Cli_For.Controlador_Filtro.Tipo_Outros = False
        Cli_For.Controlador_Filtro.Tipo_Revendedor = False

        ' The host is read now, and the callbacks resize it only when it is a JaltaRioJanela_Host,
        ' as in the client search.
        Dim Janela As Window = Janela_Responsavel

        Modulo_Animacoes.Animar_Altura(Me, Me.ActualHeight, _Pesquisa_Fornecedor_Cliente.Altura_Minima, Nothing, 100, 0, Sub()
                                                                                                                          Me.Height = _Pesquisa_Fornecedor_Cliente.Altura_Minima
                                                                                                                          If TypeOf Janela Is JaltaRioJanela_Host Then
                                                                                                                              Janela.Width = _Pesquisa_Fornecedor_Cliente.Largura_Minima
                                                                                                                          End If
                                                                                                                      End Sub, False)
        Modulo_Animacoes.Animar_Largura(Me, Me.ActualWidth, _Pesquisa_Fornecedor_Cliente.Largura_Minima, Nothing, 100, 0, Sub()
                                                                                                                          _Pesquisa_Fornecedor_Cliente.Opacity = 0
                                                                                                                          _Pesquisa_Fornecedor_Cliente.Abrir_Selecao(Tela_Raiz_Recibo, Tela_Em_Si_Recibo, Recibo_Nome, Recibo_Nome.Text, New Thickness, Recibo_Nome, False, True, True, True, True)
                                                                                                                          Extensoes_Opacidade.Exibir(_Pesquisa_Fornecedor_Cliente, 100, 0, Nothing, True)
                                                                                                                          Me.Width = _Pesquisa_Fornecedor_Cliente.Largura_Minima
                                                                                                                          If TypeOf Janela Is JaltaRioJanela_Host Then
                                                                                                                              Janela.Height = _Pesquisa_Fornecedor_Cliente.Altura_Minima
                                                                                                                          End If
                                                                                                                      End Sub, False)

    End Sub

    ''' <summary>
    ''' Starts a new row but carries some fields over. Each mode keeps the fields that its magnifier
    ''' search does not fill: supplier mode keeps the company name, and client mode keeps the
    ''' responsible party's document, address and name.
    ''' </summary>
    Private Sub B_Limpar_Click() Handles B_Limpar_Recibo.Click
        If Controlador.Tipo_Empresa_Fornecedor Then
            ' Values are read before Nova_Linha and written back afterwards onto whatever
            ' Controlador.Linha is at that point.
            Dim Cidade = Controlador.Linha.Cidade
            Dim Data_Recibo = Controlador.Linha.Data_Recibo
            Dim Empresa = Controlador.Linha.Nome_Cli_For
            Controlador.Nova_Linha()
            Controlador.Linha.Cidade = Cidade
            Controlador.Linha.Data_Recibo = Data_Recibo
            Controlador.Linha.Nome_Cli_For = Empresa
        Else
            Dim Cidade = Controlador.Linha.Cidade
            Dim Data_Recibo = Controlador.Linha.Data_Recibo
            Dim CNPJ_CPF = Controlador.Linha.CNPJ_CPF
            Dim Endereco = Controlador.Linha.Endereco
            Dim Responsavel = Controlador.Linha.Nome_Responsavel
            Controlador.Nova_Linha()
            Controlador.Linha.Cidade = Cidade
            Controlador.Linha.Data_Recibo = Data_Recibo
            Controlador.Linha.CNPJ_CPF = CNPJ_CPF
            Controlador.Linha.Endereco = Endereco
            Controlador.Linha.Nome_Responsavel = Responsavel
        End If
    End Sub
#End Region

#Region "Log"

    ''' <summary>
    ''' Builds the description from the print kind. For example, Padrao = False gives "Imprimiu
    ''' Recibo - Customizado".
    ''' </summary>
    Private Sub Monta_Log(Padrao As Boolean)
        Dim _Log_Descricao As String = "Imprimiu Recibo - " & If(Padrao, "Padrão", "Customizado")

        Dim _Log_Tela As Log.Enum.Telas
        ' Three origins map to their own log screens, and every other origin, including an unset
        ' one, falls back to Financeiro_ContasPagarReceber.
        Select Case _Tela_Origem
            Case Enumerador.Financeiro.Tela_De_Origem.Financeiro_ContasPagarReceberCSS_Busca
                _Log_Tela = Log.Enum.Telas.Financeiro_ContasPagarReceberCSS_Busca
            Case Enumerador.Financeiro.Tela_De_Origem.Financeiro_ContasPagarReceberCSS_Busca_Simples
                _Log_Tela = Log.Enum.Telas.Financeiro_ContasPagarReceberCSS_Busca_Simples
            Case Enumerador.Financeiro.Tela_De_Origem.Gerenciamento_Financeiro_Movimento_Contabil
                _Log_Tela = Log.Enum.Telas.Financeiro_Movimento_Contabil_Recibo
            Case Else
                _Log_Tela = Log.Enum.Telas.Financeiro_ContasPagarReceber
        End Select

        Log.Log.Escrever(Log.Enum.Modulo.Financeiro, _Log_Tela, Log.Enum.Acao_INTERMEDIARIO.Imprimir, _Log_Descricao)
    End Sub

#End Region

End Class
