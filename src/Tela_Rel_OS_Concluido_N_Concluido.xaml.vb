' A dockable WPF screen that gathers report filters for branch, customer, service and a date range
' into a report controller bound as its DataContext, and prints that report on request. Clicking a
' field's lookup opens a search panel: the screen animates to the panel's minimum size, and when
' the search ends it animates back to the root's minimum size and copies the chosen entity into
' the controller. Printing is gated on the Corporate flag, runs the controller's search, and maps
' validation exceptions to the offending field. A successful Pesquisa_Concluida shows a circular
' wait screen and then opens the report on the dispatcher.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Threading
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports S9_Excecao.Excecoes
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' Filter values live in Controlador, not in this class, so the XAML bindings and the code below
''' read and write the same object.
''' </summary>
Public Class Tela_Rel_OS_Concluido_N_Concluido : Inherits JaltaRioTela_Acoplavel

#Region "Propriedades"
    ''' <summary>
    ''' Created at field initialisation, so it already exists when the constructor assigns it as
    ''' DataContext; WithEvents lets Pesquisa_Concluida be handled further down.
    ''' </summary>
    Public WithEvents Controlador As New Classe_OS_Concluido_N_Concluido_Relatorio
#End Region

#Region "Propriedades - Pesquisa"
    ''' <summary>
    ''' Both search panels are rebuilt on every lookup click; because the fields are WithEvents,
    ''' each Terminou_Pesquisa handler follows whichever instance is currently assigned.
    ''' </summary>
    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, View_Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    Private WithEvents _Pesquisa_Prod_Serv As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)
#End Region

#Region "Construtor"
    Public Sub New()
        Call InitializeComponent()
        ' DataContext is set after InitializeComponent, so bindings declared in XAML resolve
        ' against the controller.
        DataContext = Controlador
        Call Controlador.Adiciona_Situacao()
    End Sub
#End Region

#Region "Keyboard e Dialogos"
    Private Sub Tela_Rel_OS_Concluido_N_Concluido_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Every key is marked handled up front and unmarked for keys this screen does not own, so
        ' only Ctrl+P and Escape are consumed here.
        e.Handled = True

        ' Bitmask test, so extra modifiers still count: with Control and Shift held, Modifiers And
        ' Control equals Control and the flag is True.
        Dim Pressionou_Ctrl As Boolean = (System.Windows.Input.Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key
            Case Key.P
                If Pressionou_Ctrl Then
                    ' Ctrl+P is consumed even when the print button is disabled, because Handled
                    ' stays True and only the call is skipped.
                    If btnImprimir.IsEnabled Then Call btnImprimir_Click()
                Else
                    e.Handled = False
                End If
            Case Key.Escape
                Call Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select

    End Sub
    Private Sub Tela_Rel_OS_Concluido_N_Concluido_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' Static keeps the flag for this instance across calls, so focus moves to the branch field
        ' only on the first Loaded and not when Loaded fires again.
        Static Primeira_Vez As Boolean = False
        If Primeira_Vez Then Exit Sub
        Primeira_Vez = True

        Text_Filial.Focus()

    End Sub
#End Region

#Region "Botões"
    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' Double-clicks on the control bar are swallowed while the screen is undocked and passed
        ' through when it is docked.
        If Not Acoplado Then e.Handled = True Else e.Handled = False
    End Sub
#End Region

#Region "Detalhes Filial"
    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Filial.Clicou_Lupa
        ' The branch lookup is delegated to the controller's Detalhe_Filial, passing the text
        ' already typed in Text_Filial.
        Call Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Text_Cliente, Nothing, Text_Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Text_Filial, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, False, True, True, "")
    End Sub
#End Region

#Region "Detalhes Cliente"
    Private Sub Text_Cliente_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Cliente.Clicou_Lupa

        _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, View_Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Clientes - Busca", {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New CustomerSupplierSearchFilterView(), Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Normal, New Classe_Cli_For_Movimento(), Nothing, Nothing, "", Nothing)
        ' A fresh filter is assigned and then narrowed to active records of the client type only.
        _Pesquisa_Cliente.Controlador.Controlador_Filtro = New Classe_Configuracoes_Filtros_Cli_For(False, "Cli_For")
        With _Pesquisa_Cliente.Controlador.Controlador_Filtro
            .Tipo_Cliente = True
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = False
            .Tipo_Funcionario = False
            .Todos_Ativo_Inativo = False
            .Ativo = True
        End With

        ' Photos are searched only while the complete template is shown; this handler keeps that
        ' in step when the user switches templates.
        AddHandler _Pesquisa_Cliente.Alterou_Template, Sub(send, Nome_Template) _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"

        ' Sets the flag for the starting layout too, since the handler above only runs on later
        ' template changes.
        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = _Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor"

        ' Window and screen are captured in locals so the animation callbacks use the same
        ' references when they run later.
        Dim Janela As Window = Janela_Responsavel
        Dim Tela As FrameworkElement = Me

        ' The height and width animations are started together. The search is opened only in the
        ' width callback, at opacity 0, and Exibir then brings it in. When hosted in
        ' JaltaRioJanela_Host, the window is resized too, with one dimension set in each callback.
        S9_Funcoes.Modulo_Animacoes.Animar_Altura(Tela, Tela.ActualHeight, _Pesquisa_Cliente.Altura_Minima, Nothing, 100, 0, Sub()
                                                                                                                                Tela.Height = _Pesquisa_Cliente.Altura_Minima
                                                                                                                                If TypeOf (Janela) Is JaltaRioJanela_Host Then Janela.Width = _Pesquisa_Cliente.Largura_Minima
                                                                                                                            End Sub, False)

        S9_Funcoes.Modulo_Animacoes.Animar_Largura(Tela, Tela.ActualWidth, _Pesquisa_Cliente.Largura_Minima, Nothing, 100, 0, Sub()
                                                                                                                                _Pesquisa_Cliente.Opacity = 0
                                                                                                                                _Pesquisa_Cliente.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Text_Servico, Text_Cliente.Text, Nothing, Text_Cliente, False, True, True, True, True)
                                                                                                                                _Pesquisa_Cliente.Exibir(100, 0, Nothing, True)
                                                                                                                                Tela.Width = _Pesquisa_Cliente.Largura_Minima
                                                                                                                                If TypeOf (Janela) Is JaltaRioJanela_Host Then Janela.Height = _Pesquisa_Cliente.Altura_Minima
                                                                                                                            End Sub, False)

    End Sub
    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As View_Cli_For_Movimento) Handles _Pesquisa_Cliente.Terminou_Pesquisa

        ' After any search ends, cancelled or not, the screen animates back to the root's minimum
        ' size before the outcome is checked.
        Dim Tempo_Animacao As Decimal = 100
        With Janela_Responsavel
            Dim Tela As FrameworkElement = Me
            S9_Funcoes.Modulo_Animacoes.Animar_Altura(Tela, Tela.ActualHeight, Tela_Raiz.MinHeight, Nothing, Convert.ToInt32(Tempo_Animacao), 0, Sub() Tela.Height = Tela_Raiz.MinHeight, True)
            S9_Funcoes.Modulo_Animacoes.Animar_Largura(Tela, Tela.ActualWidth, Tela_Raiz.MinWidth, Nothing, Convert.ToInt32(Tempo_Animacao), 0, Sub() Tela.Width = Tela_Raiz.MinWidth, True)
        End With

        ' Cancelled or empty results leave the customer detail unchanged.
        If Cancelado Then Exit Sub

        If Entidade_Selecionada Is Nothing Then Exit Sub

        ' Ordem goes to Valor_Salvar, Codigo to Valor_Chave and Nome to Valor_Detalhe;
        ' Desabilita_Buscas is True during all three writes and reset afterwards.
        Controlador.Detalhe_Cliente.Desabilita_Buscas = True
        Controlador.Detalhe_Cliente.Valor_Salvar = Entidade_Selecionada.Ordem
        Controlador.Detalhe_Cliente.Valor_Chave = Entidade_Selecionada.Codigo
        Controlador.Detalhe_Cliente.Valor_Detalhe = Entidade_Selecionada.Nome
        Controlador.Detalhe_Cliente.Desabilita_Buscas = False

    End Sub
#End Region

#Region "Detalhes Serviço"
    Private Sub Text_Servico_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Servico.Clicou_Lupa

        _Pesquisa_Prod_Serv = New Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)("Serviços - Busca", {"Busca_Simples_ProdServ", "Busca_Media_ProdServ", "Busca_Completa_ProdServ"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New Tela_ProdServ_Busca_Filtro(), Nothing, Nothing, False, False, New UC_ProdServ_Filtro_Texto_Adicional(), "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Normal, New S9_Classes.Classe_ProdServ(False, False), Nothing, Nothing, "", Nothing)
        ' Unlike the customer search, the panel's existing filter object is reused and only the
        ' service type flag is left on.
        With _Pesquisa_Prod_Serv.Controlador.Controlador_Filtro
            .Tipo_Edicao = False
            .Tipo_Grade = False
            .Tipo_Lote = False
            .Tipo_Normal = False
            .Tipo_Serie = False
            .Tipo_Servico = True
        End With

        Dim Janela As Window = Janela_Responsavel
        Dim Tela As FrameworkElement = Me

        S9_Funcoes.Modulo_Animacoes.Animar_Altura(Tela, Tela.ActualHeight, _Pesquisa_Prod_Serv.Altura_Minima, Nothing, 100, 0, Sub()
                                                                                                                                  Tela.Height = _Pesquisa_Prod_Serv.Altura_Minima
                                                                                                                                  If TypeOf (Janela) Is JaltaRioJanela_Host Then Janela.Width = _Pesquisa_Prod_Serv.Largura_Minima
                                                                                                                              End Sub, False)

        S9_Funcoes.Modulo_Animacoes.Animar_Largura(Tela, Tela.ActualWidth, _Pesquisa_Prod_Serv.Largura_Minima, Nothing, 100, 0, Sub()
                                                                                                                                  _Pesquisa_Prod_Serv.Opacity = 0
                                                                                                                                  ' The arguments mirror the customer search, except
                                                                                                                                  ' that Data_De is passed where that one passes
                                                                                                                                  ' Text_Servico, a 30/25 margin replaces Nothing, and
                                                                                                                                  ' the bevel setting comes from the control buttons.
                                                                                                                                  _Pesquisa_Prod_Serv.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Data_De, Text_Servico.Text, New Thickness(30, 25, 30, 25), Text_Servico, False, Botoes_Controle_Tela.Mostrar_Chanfro, True, True, True)
                                                                                                                                  _Pesquisa_Prod_Serv.Exibir(100, 0, Nothing, True)
                                                                                                                                  Tela.Width = _Pesquisa_Prod_Serv.Largura_Minima
                                                                                                                                  If TypeOf (Janela) Is JaltaRioJanela_Host Then Janela.Height = _Pesquisa_Prod_Serv.Altura_Minima
                                                                                                                              End Sub, False)

    End Sub
    Private Sub _Pesquisa_Prod_Serv_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Prod_Serv_Busca) Handles _Pesquisa_Prod_Serv.Terminou_Pesquisa

        Dim Tempo_Animacao As Decimal = 100
        With Janela_Responsavel
            Dim Tela As FrameworkElement = Me
            S9_Funcoes.Modulo_Animacoes.Animar_Altura(Tela, Tela.ActualHeight, Tela_Raiz.MinHeight, Nothing, Convert.ToInt32(Tempo_Animacao), 0, Sub() Tela.Height = Tela_Raiz.MinHeight, True)
            S9_Funcoes.Modulo_Animacoes.Animar_Largura(Tela, Tela.ActualWidth, Tela_Raiz.MinWidth, Nothing, Convert.ToInt32(Tempo_Animacao), 0, Sub() Tela.Width = Tela_Raiz.MinWidth, True)
        End With

        If Cancelado Then Exit Sub

        If Entidade_Selecionada Is Nothing Then Exit Sub

        Controlador.Detalhe_Servico.Desabilita_Buscas = True
        ' The cast requires the Prod_Serv_Busca instance to convert to Prod_Serv; otherwise CType
        ' throws InvalidCastException before any value is written.
        Controlador.Detalhe_Servico.Valor_Salvar = CType(Entidade_Selecionada, Prod_Serv).Ordem
        Controlador.Detalhe_Servico.Valor_Chave = CType(Entidade_Selecionada, Prod_Serv).Codigo
        Controlador.Detalhe_Servico.Valor_Detalhe = CType(Entidade_Selecionada, Prod_Serv).Nome
        Controlador.Detalhe_Servico.Desabilita_Buscas = False

    End Sub
#End Region

#Region "Movimentações"
    ''' <summary>
    ''' Declared without parameters so both the button's Click and the Ctrl+P branch in KeyDown can
    ''' call it.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click

        ' Inferred as Object and left Nothing unless a catch block stores the field control that
        ' the dialog receives.
        Dim Mensagem_Erro = Nothing

        Dim Mensagem As String = ""

        ' Without Corporate enabled, only the standard message is shown and no search or log entry
        ' happens.
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            Call S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate_Relatorio, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, btnImprimir, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Try

            ' Validation failures surface as exceptions caught below; the access log is written
            ' only when this call returns normally.
            Controlador.Pesquisar_OS_Concluido_N_Concluido()

            'Log de acesso
            Mensagem = "Imprimiu relatório"
            Call S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Relatorio, S9_Classe_Dados.Util.Log.Enum.Telas.Rel_OS_Concluido_N_Concluido, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Imprimir_Lista, Mensagem)

        Catch ex As Campo_Obrigatorio_Branco

            ' A field name with no matching case leaves Mensagem_Erro as Nothing; the dialog still
            ' appears, just without a field control.
            Select Case ex.Nome_Campo
                Case "Filial"
                    Mensagem_Erro = Text_Filial
                    Text_Filial.Mensagem_Erro = ex.Message
                Case "Data Inicial"
                    Mensagem_Erro = Data_De
                    Data_De.Mensagem_Erro = ex.Message
                Case "Data Final"
                    Mensagem_Erro = Data_Ate
                    Data_Ate.Mensagem_Erro = ex.Message
            End Select

            Mensagem = ex.Message

            Call S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Mensagem_Erro, Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As Campo_Incorreto

            ' Only the two date fields are mapped for incorrect values; the branch field is
            ' handled only in the blank-field case above.
            Select Case ex.Nome_Campo
                Case "Data Inicial"
                    Mensagem_Erro = Data_De
                    Data_De.Mensagem_Erro = ex.Message
                Case "Data Final"
                    Mensagem_Erro = Data_Ate
                    Data_Ate.Mensagem_Erro = ex.Message
            End Select

            Mensagem = ex.Message

            Call S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Mensagem_Erro, Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As Exception

            ' Any other exception shows its message under an error title with no field control
            ' attached.
            Call S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
        End Try

    End Sub
#End Region

#Region "Rotinas"
    Private Sub Controlador_Pesquisa_Concluida(ByVal sender As Object, ByVal e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida
        ' Marked handled before branching, so both the error path and the success path count as
        ' handled.
        e.Handled = True
        If Not e.Exception Is Nothing Then
            ' On failure the dialog's callback moves focus to the next element, and the report is
            ' not opened.
            Call S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Sub() MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If
        ' The wait screen is shown with a 300-unit animation; its completion callback is what
        ' triggers the report.
        Dim Espera As New S9_Funcoes.Espera_Circular

        Call S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Espera, Tela_Raiz, Tela_Em_Si, False, 300, 0, True, Sub()
                                                                                                          ' BeginInvoke queues the report opening on a later
                                                                                                          ' dispatcher turn instead of running it inside the
                                                                                                          ' animation callback.
                                                                                                          Dispatcher.BeginInvoke(New UiCallback(Sub()
                                                                                                                                                    ' Retorno_Foco is set before Abrir_Relatorio so the
                                                                                                                                                    ' print button is the focus target the report
                                                                                                                                                    ' receives.
                                                                                                                                                    Relatorio.Retorno_Foco = btnImprimir
                                                                                                                                                    Controlador.Abrir_Relatorio()
                                                                                                                                                End Sub))
                                                                                                      End Sub, Nothing, True, Nothing)
    End Sub
#End Region

End Class
