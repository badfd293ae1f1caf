' Runs the expedição check of an outgoing sale. The user picks a sale whose stock is already
' effected, then scans or types product codes that are matched against the sale's items and
' confirmed as checked, with lots and serials entered per item where the settings require them.
' The screen binds to a Classe_Movimento_Expedicao controller, which holds the loaded sale, its
' items, the current entry line and the checking settings; the code here routes input, focus and
' errors around it. Localiza_Produto is the hub: the code boxes' key, focus and picker events feed
' it, and B_Ok_Click confirms the line it prepared. Boolean fields shared across the handlers stop
' lookups from re-running while a dialog or picker is open and record whether the last code lacked
' a grade or an edition, and the counting mode chosen in Informar_Teclado_Leitor decides which
' code box is live, how much of a line each confirmation counts and where errors and focus go.
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Classes.Ex_Classes
Imports S9_Funcoes
Imports S9_Funcoes.Dialogo
Imports S9_Utilitarios_Dados

Partial Public Class DockedScreen2
    Inherits JaltaRioTela_Acoplavel

#Region "Propriedades"
    ''' <summary>
    ''' Identifies this screen to the help files opened by F1 and to the entries written by
    ''' Grava_Log.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs
        Get
            Return Enumerador.Tela_Origem_Logs.Tela_Expedicao
        End Get
    End Property

    ''' <summary>
    ''' Grade picker, opened by the up-arrow key when the last lookup hit a code that lacks its
    ''' grade; declared WithEvents so its selection and close events reach the handlers below.
    ''' </summary>
    Private WithEvents _Busca_Produto_Grade As Tela_Busca_Produtos_Grade
    ''' <summary>
    ''' Set by Localiza_Produto when the code needs a grade; the up-arrow handlers read it to choose
    ''' which picker to open. It is reset to False each time a lookup reaches its Try block.
    ''' </summary>
    Private _Controle_Produto_Grade As Boolean
    ''' <summary>
    ''' Edition picker, the counterpart of _Busca_Produto_Grade for codes that lack an edition.
    ''' </summary>
    Private WithEvents _Busca_Produto_Edicao As Tela_Busca_Produtos_Edicao
    ''' <summary>
    ''' Same role as _Controle_Produto_Grade, for a code that lacks an edition.
    ''' </summary>
    Private _Controle_Produto_Edicao As Boolean
    ''' <summary>
    ''' True while the general product search is open, and Localiza_Produto then skips the lookup.
    ''' Cleared when that search ends, whether cancelled or not.
    ''' </summary>
    Private _Localizando As Boolean = False
    ''' <summary>
    ''' While True, Localiza_Produto returns False at once. It is raised while an incomplete-code
    ''' dialog or a grade or edition picker is open, so focus moving between boxes does not start
    ''' another lookup, and lowered by the dialog callback, by a picker's close event or by a picker
    ''' selection.
    ''' </summary>
    Private _Nao_Validar_Busca_ProdServ As Boolean = False

    ''' <summary>
    ''' Search used to pick the outgoing sale to check; a new instance is built each time
    ''' Exibir_Busca_Movimento_Saida runs.
    ''' </summary>
    Private WithEvents _Pesquisa_Movimento_Saida As Tela_Busca_Simples(Of S9DbContext, S9_Classe_Dados.Movimento, View_Movimento_Pesquisa, Classe_Movimento_Saida_Tela_Saida_Expedicao, Tela_Movimento_Saida)
    ''' <summary>
    ''' Shared with the XAML through DataContext; holds the loaded sale, its items, the current
    ''' entry line and the checking settings read throughout this screen.
    ''' </summary>
    Public Property Controlador As Classe_Movimento_Expedicao = New Classe_Movimento_Expedicao
    ''' <summary>
    ''' General product search, opened by the magnifier on either code box.
    ''' </summary>
    Private WithEvents _Pesquisa_Prod_Serv As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)
    Private _Handler_Adicionado As Boolean = False
    ''' <summary>
    ''' Supplies the "only with stock" check box that the lot search filter reads.
    ''' </summary>
    Private _UC_Filtro_Busca As UC_Detalhe_Prod_Serv_Lote_Filtro_Busca

    ''' <summary>
    ''' Serial picker; the chosen serial is written into the current entry line.
    ''' </summary>
    Private WithEvents _Tela_Serie As Tela_Busca_Basicos(Of View_Prod_Serv_Series, View_Prod_Serv_Series)
    ''' <summary>
    ''' Lot picker; the chosen lot is written into the current entry line.
    ''' </summary>
    Private WithEvents _Tela_Lote As Tela_Busca_Basicos(Of View_Prod_Serv_Lotes, View_Prod_Serv_Lotes)

    ''' <summary>
    ''' Read once when the screen is built, so the configuration menu keeps the permission this
    ''' screen started with for as long as it stays open.
    ''' </summary>
    Private _Permite_Abrir_Configuracao As Boolean = Classe_Permissoes_Telas_Configuracao.EXPEDICAO
    ''' <summary>
    ''' Turned off only for the span of the silent lookup run by the up-arrow handlers, so an
    ''' incomplete code opens its picker without a dialog first.
    ''' </summary>
    Private _Exibir_Mensagem_Codigo_Incompleto As Boolean = True
#End Region

    ''' <summary>
    ''' Setting DataContext to Controlador makes every XAML binding on the screen read and write the
    ''' controller's properties, including the current entry line that the code, lot and serial
    ''' boxes feed.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Me.DataContext = Controlador
        ' The lot and serial boxes get their magnifier handlers here through AddHandler, while the
        ' code boxes use Handles clauses further down.
        AddHandler Campo_Insere_Lote.Clicou_Lupa, AddressOf Campo_Insere_Lote_Clicou_Lupa
        AddHandler Campo_Insere_Serie.Clicou_Lupa, AddressOf Campo_Insere_Serie_Clicou_Lupa
        ' The counting modes, by their codes; the screen opens counting by product.
        Informar_Teclado_Leitor.Lista = Ex_Enumeradores.Listar(Of Enumerador.Teclado_Leitor_Contagem)(Nothing)
        Informar_Teclado_Leitor.SelectedIndex = 0
    End Sub

#Region "Métodos Privados"

    ''' <summary>
    ''' Opens the sale picker with filters fixed by code, so only sales whose stock is effected, and
    ''' not later undone, can be chosen. Financial status is also forced to effected unless
    ''' EXIBIR_SAIDAS_SEM_FINANCEIRO_EFETIVADO is on; with the setting off, a sale whose stock is
    ''' effected but whose financial part is still pending does not appear.
    ''' </summary>
    Private Sub Exibir_Busca_Movimento_Saida()
        Dim _Filtro_Tela_Cabecalho As New UC_Movimento_Busca_Filtro_Cabecalho_Saida_Expedicao
        With _Filtro_Tela_Cabecalho
            ' The header's stock and financial status grids are hidden because those filters are
            ' set below and are not the user's to change.
            .Grid_Estoque_Efetivado.Visibility = Visibility.Collapsed
            .Grid_Financeiro_Efetivado.Visibility = Visibility.Collapsed

            Dim _Filtro_Tela_Basico As New UC_Movimento_Busca_Filtro_Basico_Saida_Expedicao(
                Controlador.Controlador_Configuracoes.EXIBIR_SAIDAS_SEM_FINANCEIRO_EFETIVADO)
            _Filtro_Tela_Basico.Label_Prod_Serv.Text = "Produto"
            _Filtro_Tela_Basico.Label_Titulo_Prod_Serv.Text = "Produto"
            ' The stock menu is always disabled since stock status is fixed to effected; the
            ' financial menu is disabled only when the setting is off.
            _Filtro_Tela_Basico.Menu_Estoque.IsEnabled = False

            If Not Controlador.Controlador_Configuracoes.EXIBIR_SAIDAS_SEM_FINANCEIRO_EFETIVADO Then
                _Filtro_Tela_Basico.Menu_Financeiro.IsEnabled = False
            End If

            _Pesquisa_Movimento_Saida = New Tela_Busca_Simples(Of S9DbContext, S9_Classe_Dados.Movimento,
                                                                     View_Movimento_Pesquisa,
                                                                     Classe_Movimento_Saida_Tela_Saida_Expedicao,
                                                                     Tela_Movimento_Saida)("Saídas - Busca", {"Busca_Simples_Movimento", "Busca_Completa_Movimento"},
                                                                                           "Estilo_Expander_Busca_Movimento",
                                                                                           "Estilo_Borda_Externa_Movimento", "Nome", _Filtro_Tela_Basico,
                                                                                           Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados",
                                                                                           Nothing, True, Nothing, False,
                                                                                           Ambiente.Versao_Shop.Todos,
                                                                                           Controlador.Controlador_Movimento,
                                                                                           _Filtro_Tela_Cabecalho,
                                                                                           Nothing, "Tela_Expedicao", Nothing)
            ' These filter values go on the picker's controller after it is built and before
            ' Abrir_Selecao opens it. Habilita_Trocar_Efetivacao_Estoque at False keeps the user
            ' from switching the stock status filter.
            CType(_Pesquisa_Movimento_Saida.Controlador, Classe_Movimento_Saida_Tela_Saida).Controlador_Filtros.Desconsiderar_Saidas_Desefetivadas = True
            CType(_Pesquisa_Movimento_Saida.Controlador, Classe_Movimento_Saida_Tela_Saida).Controlador_Filtros.Estoque_Efetivado = True
            CType(_Pesquisa_Movimento_Saida.Controlador, Classe_Movimento_Saida_Tela_Saida).Controlador_Filtros.Estoque_Nao_Efetivado = False
            CType(_Pesquisa_Movimento_Saida.Controlador, Classe_Movimento_Saida_Tela_Saida).Controlador_Filtros.Habilita_Trocar_Efetivacao_Estoque = False
            ' With the setting off, only sales whose financial part is effected are listed; with
            ' it on, the financial filter is not touched here.
            If Not Controlador.Controlador_Configuracoes.EXIBIR_SAIDAS_SEM_FINANCEIRO_EFETIVADO Then
                CType(_Pesquisa_Movimento_Saida.Controlador, Classe_Movimento_Saida_Tela_Saida).Controlador_Filtros.Financeiro_Efetivado = True
                CType(_Pesquisa_Movimento_Saida.Controlador, Classe_Movimento_Saida_Tela_Saida).Controlador_Filtros.Financeiro_Nao_Efetivado = False
            End If
            _Pesquisa_Movimento_Saida.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, B_Gravar, "", New Thickness(45, 40, 45, 40), B_Buscar, False, True, False, False, True)
        End With
    End Sub

    ''' <summary>
    ''' Shows an error raised for a serial and hands focus back to the serial box; the lot version
    ''' below does the same for the lot box.
    ''' </summary>
    Private Sub Controlador_Movimento_Serie_Erro(ex As Exception)
        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Foco_Acessibilidade:=Campo_Insere_Serie)
    End Sub

    Private Sub Controlador_Movimento_Lote_Erro(ex As Exception)
        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Foco_Acessibilidade:=Campo_Insere_Lote)
    End Sub

    ''' <summary>
    ''' Async Sub, so the caller does not wait: code placed after a call to this method runs before
    ''' the sale has finished loading.
    ''' </summary>
    Private Async Sub Carregar_Movimento_Saida_Selecionado(Sequencia As Integer)
        Await Controlador.Controlador_Movimento.Carregar_Movimento_Completo(Sequencia)
    End Sub

    ''' <summary>
    ''' Matches the code in the active box against the loaded sale and prepares the current line for
    ''' confirmation, returning True only when the product was found so that callers move focus on.
    ''' The box depends on the mode: Por_Produto uses Campo_Visualizar_Codigo, every other mode
    ''' Campo_Insere_Codigo. An incomplete code sets a flag for the up-arrow pickers, shows the
    ''' matched product on the line and leaves an error mark.
    ''' </summary>
    Public Function Localiza_Produto() As Boolean
        If _Nao_Validar_Busca_ProdServ Then
            Return False
        End If

        ' The lookup needs a current line that already holds a non-empty code; the key handlers
        ' push the box text to the line before calling here.
        If Controlador.Controlador_Movimento.Controlador_Itens.Linha IsNot Nothing Then
            If Not Controlador.Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Codigo = String.Empty Then
                If Not _Localizando Then
                    ' The mode is read from the selector on every call, so switching modes
                    ' mid-entry takes effect on the next lookup.
                    Dim _Tipo_Contagem As Enumerador.Teclado_Leitor_Contagem = Ex_Enumeradores.Ler_Item(Of Enumerador.Teclado_Leitor_Contagem, String)(Informar_Teclado_Leitor.SelectedValue.ToString(), False)
                    Dim _Campo_Codigo As JaltaRioTextBox = Campo_Insere_Codigo
                    If _Tipo_Contagem = Enumerador.Teclado_Leitor_Contagem.Por_Produto Then
                        _Campo_Codigo = Campo_Visualizar_Codigo
                    End If

                    Try
                        ' Both flags start False so a value left by an earlier code cannot make
                        ' the up-arrow open the wrong picker.
                        _Controle_Produto_Edicao = False
                        _Controle_Produto_Grade = False

                        ' The raw text is looked up, then the box text is replaced with the
                        ' cleaned code, and the sale's list is searched with that cleaned code. An
                        ' exception from any of these calls goes to the Catch blocks below, and
                        ' the box keeps whatever text it had by then.
                        Dim _Resultado_Produto As Funcoes_Util_Dados.Retorno_Encontra_Produto = Funcoes_Util_Dados.Encontra_Produto(_Campo_Codigo.Text)
                        _Campo_Codigo.Text = Funcoes_Util_Dados.Limpa_Codigo_Produto(_Campo_Codigo.Text)

                        Controlador.Localiza_Produto_Lista_Conferencia(_Campo_Codigo.Text, _Tipo_Contagem)

                        ' Por_Produto checks a whole line at once and the other modes one unit per
                        ' read: for a line with Quantidade 4, Por_Produto sets Qtde_Conferir to 4,
                        ' while the other modes set 1.
                        If _Tipo_Contagem = Enumerador.Teclado_Leitor_Contagem.Por_Produto Then
                            Controlador.Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Qtde_Conferir = Controlador.Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Quantidade
                        Else
                            Controlador.Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Qtde_Conferir = 1
                        End If

                        ' On success, error marks left on the screen by earlier attempts are
                        ' cleared.
                        Funcoes.Limpa_Mensagens_Erro(Me)

                        Return True

                    Catch ex As S9_Excecao.Excecoes.Movimento.Codigo_Incompleto_Edicao
                        ' The two incomplete-code catches must stay ahead of the general Exception
                        ' catch, which would otherwise take them first.
                        _Controle_Produto_Edicao = True
                        If _Exibir_Mensagem_Codigo_Incompleto Then
                            ' With the flag up, focus changes caused by the dialog do not run the
                            ' lookup again; the callback lowers it when the dialog closes. In the
                            ' silent up-arrow run no dialog appears and the flag is left as it
                            ' was.
                            _Nao_Validar_Busca_ProdServ = True
                            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Foco_Acessibilidade:=_Campo_Codigo,
                                       CallBack:=Sub()
                                                     _Nao_Validar_Busca_ProdServ = False
                                                 End Sub)
                        End If
                        ' The product is still shown on the line even though the code needs a
                        ' grade or edition to be complete. The error mark stays on the field
                        ' until a full code is found.
                        ' Typed over an item of the sale, the code goes on a new line: the item keeps its own.
                        Controlador.Libera_Item_Localizado(_Campo_Codigo.Text)
                        ' The line's Codigo_Completo and Nome are taken from the exception's
                        ' product fields, and False keeps callers from moving focus on.
                        Controlador.Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Codigo_Completo = ex.Codigo_Prod_Serv
                        Controlador.Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Nome = ex.Nome_Prod_Serv
                        _Campo_Codigo.Mensagem_Erro = ex.Message
                        Return False
                    Catch ex As S9_Excecao.Excecoes.Movimento.Codigo_Incompleto_Grade
                        ' Same handling as the edition case, but the flag set is the grade one, so
                        ' the up-arrow opens the grade picker instead.
                        _Controle_Produto_Grade = True
                        If _Exibir_Mensagem_Codigo_Incompleto Then
                            _Nao_Validar_Busca_ProdServ = True
                            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Foco_Acessibilidade:=_Campo_Codigo,
                                       CallBack:=Sub()
                                                     _Nao_Validar_Busca_ProdServ = False
                                                 End Sub)
                        End If
                        ' Typed over an item of the sale, the code goes on a new line: the item keeps its own.
                        Controlador.Libera_Item_Localizado(_Campo_Codigo.Text)
                        Controlador.Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Codigo_Completo = ex.Codigo_Prod_Serv
                        Controlador.Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Nome = ex.Nome_Prod_Serv
                        _Campo_Codigo.Mensagem_Erro = ex.Message
                        Return False
                    Catch ex As Exception
                        ' Any other failure shows its message, marks the box and leaves the line
                        ' as it is.
                        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Foco_Acessibilidade:=_Campo_Codigo)
                        _Campo_Codigo.Mensagem_Erro = ex.Message
                        Return False
                    End Try
                End If
            End If
        End If

        ' Reached when the lookup is skipped: suppression is off but there is no current line, its
        ' code is empty, or a product search is open. A fresh line replaces the current one, error
        ' marks are cleared, and False keeps callers from moving focus on.
        Controlador.Controlador_Movimento.Controlador_Itens.Nova_Linha()
        Funcoes.Limpa_Mensagens_Erro(Me)
        Return False
    End Function

    ''' <summary>
    ''' Opens the lot entry screen for an item; Somente_Leitura True is used when viewing from the
    ''' item list. A quantity of zero or less stops with a message asking for the quantity first,
    ''' and an item that is not a lot item is ignored without a message.
    ''' </summary>
    Private Sub Mostrar_Lotes(Item_Atual As Movimento_Item, Somente_Leitura As Boolean, Optional Objeto_Foco As FrameworkElement = Nothing)

        If Item_Atual.Quantidade <= 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Digite a quantidade para definir os lotes.")
            Return
        End If

        'Verifica se o objeto é um prod_serv_Saida com tipo Lote
        If Item_Atual.Linha_Banco_Dados.Tipo <> Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Lote) Then
            Exit Sub
        End If

        'Cria Nova tela
        Dim _UC_Lote As UC_Detalhe_Prod_Serv_Lote_Expedicao = Instanciar_Tela_Lotes(Item_Atual, Objeto_Foco)
        ' When the lot screen finishes, focus goes to the lot launch button.
        AddHandler _UC_Lote.Concluido,
                   Sub()
                       B_Lancar_Lotes.Focus()
                   End Sub

        _UC_Lote.Somente_Leitura = Somente_Leitura

        'Exibe a tela
        _UC_Lote.Item_Atual = Item_Atual
        Exibir_Tela(_UC_Lote, Tela_Raiz, Tela_Em_Si, , , Transicao:=Animacoes.Tipos_Transicoes.Nenhum)
    End Sub

    ''' <summary>
    ''' Serial counterpart of Mostrar_Lotes, with two differences: a Nothing item is ignored and
    ''' there is no quantity check. The item reaches the serial screen through
    ''' Instanciar_Tela_Series's constructor argument rather than an Item_Atual property.
    ''' </summary>
    Private Sub Mostrar_Series(Item_Atual As Movimento_Item, Somente_Leitura As Boolean, Optional Objeto_Foco As FrameworkElement = Nothing)
        With Item_Atual
            ' The With block only evaluates Item_Atual; no member is read before this check, so a
            ' Nothing item exits without error.
            If Item_Atual Is Nothing Then
                Exit Sub
            End If

            'Verifica se o objeto é um prod_serv_Saida com tipo Serie
            If .Linha_Banco_Dados.Tipo <> Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Serie) Then
                Exit Sub
            End If

            'Cria Nova tela
            Dim _UC_Series As UC_Detalhe_Prod_Serv_Serie_Expedicao = Instanciar_Tela_Series(Item_Atual, Objeto_Foco)
            AddHandler _UC_Series.Concluido,
                       Sub()
                           B_Lancar_Series.Focus()
                       End Sub
            _UC_Series.Somente_Leitura = Somente_Leitura

            'Exibe a tela
            Exibir_Tela(_UC_Series, Tela_Raiz, Tela_Em_Si, , , Transicao:=Animacoes.Tipos_Transicoes.Nenhum)
        End With
    End Sub

    ''' <summary>
    ''' Fills the edited line's Lista_Utilizados with the lot records of every other line in
    ''' Lista_Tipo, so the lot screen gets the lots already on other lines. With lines A, B and C,
    ''' editing B leaves A's and C's lots in the list. The Clear comes first so reopening the screen
    ''' does not add them twice.
    ''' </summary>
    Private Function Instanciar_Tela_Lotes(Linha_Edicao As Movimento_Item, Objeto_Foco As FrameworkElement) As UC_Detalhe_Prod_Serv_Lote_Expedicao
        Linha_Edicao.Controlador_Movimento_Item_Lote.Lista_Utilizados.Clear()

        For Each Item As Movimento_Item In Controlador.Controlador_Movimento.Controlador_Itens.Lista_Tipo
            ' Compared by reference with Is, so only this exact object is skipped; another line of
            ' the same product still contributes its lots.
            If Item Is Linha_Edicao Then
                Continue For
            End If
            Linha_Edicao.Controlador_Movimento_Item_Lote.Lista_Utilizados.AddRange(Item.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Lote)
        Next

        Return New UC_Detalhe_Prod_Serv_Lote_Expedicao(Objeto_Foco)
    End Function

    ''' <summary>
    ''' Same gathering as Instanciar_Tela_Lotes, for serials; the serial screen also receives the
    ''' edited line itself.
    ''' </summary>
    Private Function Instanciar_Tela_Series(Linha_Edicao As Movimento_Item, Objeto_Foco As FrameworkElement) As UC_Detalhe_Prod_Serv_Serie_Expedicao
        Linha_Edicao.Controlador_Movimento_Item_Serie.Lista_Utilizados.Clear()

        For Each Item As Movimento_Item In Controlador.Controlador_Movimento.Controlador_Itens.Lista_Tipo
            If Item Is Linha_Edicao Then
                Continue For
            End If
            Linha_Edicao.Controlador_Movimento_Item_Serie.Lista_Utilizados.AddRange(Item.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Serie)
        Next

        Return New UC_Detalhe_Prod_Serv_Serie_Expedicao(Linha_Edicao, Objeto_Foco)
    End Function

    ''' <summary>
    ''' Runs the controller's confirmation of the whole check, started from the Gravar balloon; as
    ''' an Async Sub, the balloon handler does not wait for it.
    ''' </summary>
    Private Async Sub Confirmar_Conferencia()
        Await Controlador.Confirmar_Item_Conferencia()
    End Sub

#End Region

#Region "Eventos"

    ''' <summary>
    ''' The detail button is enabled only for a lot or serial item that already carries at least one
    ''' lot or serial: a lot item with an empty Lista_Lote leaves it disabled, as does any other
    ''' type. A cleared selection leaves the button as it was.
    ''' </summary>
    Private Sub ListBox_Itens_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ListBox_Itens.SelectionChanged
        If ListBox_Itens.SelectedItem Is Nothing Then
            Exit Sub
        End If

        Dim _Item_Selecionado As Movimento_Item = ListBox_Itens.SelectedItem

        Select Case _Item_Selecionado.Linha_Banco_Dados.Tipo
            Case Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Lote)
                B_Detalhe_Item.IsEnabled = _Item_Selecionado.Linha_Banco_Dados.Lista_Lote.Count > 0
            Case Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Serie)
                B_Detalhe_Item.IsEnabled = _Item_Selecionado.Linha_Banco_Dados.Lista_Serie.Count > 0
            Case Else
                B_Detalhe_Item.IsEnabled = False
        End Select
    End Sub

    ''' <summary>
    ''' Opens a read-only lot or serial view of the selected item with focus returning to the detail
    ''' button; other types do nothing.
    ''' </summary>
    Private Sub B_Detalhe_Item_Click(sender As Object, e As RoutedEventArgs) Handles B_Detalhe_Item.Click
        Dim _Item_Selecionado As Movimento_Item = ListBox_Itens.SelectedItem

        If (_Item_Selecionado Is Nothing) Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Editar", "Selecione um item para visualizar o detalhe.")
            Exit Sub
        End If


        ' Tipo is parsed into the enum here, while other handlers compare it with the enum's code
        ' string.
        Select Case Ex_Enumeradores.Ler_Item(Of Enumerador.Tipos_Prod_Serv, String)(_Item_Selecionado.Linha_Banco_Dados.Tipo, False)
            Case Enumerador.Tipos_Prod_Serv.Lote
                Mostrar_Lotes(_Item_Selecionado, True, B_Detalhe_Item)
            Case Enumerador.Tipos_Prod_Serv.Serie
                Mostrar_Series(_Item_Selecionado, True, B_Detalhe_Item)
        End Select
    End Sub

    ''' <summary>
    ''' Refilters the shown list on every change to the search box text.
    ''' </summary>
    Private Sub Campo_Busca_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Campo_Busca.TextChanged
        Controlador.Filtrar_Lista_Exibicao(Campo_Busca.Text)
    End Sub

    ''' <summary>
    ''' Row button handler with no Handles clause. The item comes from the DataContext of the list
    ''' item that contains the button, and a sender of another type does nothing. Serial and lot
    ''' items open their entry screen first and are confirmed only when it finishes; other items are
    ''' confirmed at once for their full quantity.
    ''' </summary>
    Private Sub B_Conferir_Click(sender As Object, e As RoutedEventArgs)
        Dim _Item_Selecionado As Movimento_Item

        If TypeOf sender Is JaltaRioButton Then
            Dim _Elemento As JaltaRioListBoxItem = Arvore_Visual.Localiza_Visual_Parent(Of JaltaRioListBoxItem)(CType(sender, JaltaRioButton))
            _Item_Selecionado = CType(_Elemento.DataContext, Movimento_Item)
        Else
            Exit Sub
        End If

        'exibindo tela atual para preencher as series/lote do item
        Select Case _Item_Selecionado.Linha_Banco_Dados.Tipo
            Case Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Serie)
                Dim _Tela_Serie As UC_Detalhe_Prod_Serv_Serie_Expedicao = Instanciar_Tela_Series(_Item_Selecionado, Campo_Visualizar_Codigo)
                ' When serials are not required, the screen opens with its editing area and side
                ' buttons hidden, only showing the item's serials before confirming.
                If Not Controlador.Exige_Serie Then
                    _Tela_Serie.Container_Edicao.Visibility = Visibility.Collapsed
                    _Tela_Serie.Stack_Botoes_Laterais.Visibility = Visibility.Collapsed
                End If
                AddHandler _Tela_Serie.Concluido,
                        Sub()
                            ' The whole line is counted: Qtde_Conferir is set to Quantidade, e.g.
                            ' 3 of 3, before Confirmar_Item_Conferencia runs; a failure is shown
                            ' and focus returns to the per-product code box.
                            _Item_Selecionado.Linha_Banco_Dados.Qtde_Conferir = _Item_Selecionado.Linha_Banco_Dados.Quantidade
                            Try
                                Controlador.Confirmar_Item_Conferencia(_Item_Selecionado)
                                Campo_Visualizar_Codigo.Focus()
                            Catch ex As Exception
                                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Foco_Acessibilidade:=Campo_Visualizar_Codigo)
                            End Try
                        End Sub
                Exibir_Tela(_Tela_Serie, Tela_Raiz, Tela_Em_Si)
            Case Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Lote)
                Dim _Tela_Lote As UC_Detalhe_Prod_Serv_Lote_Expedicao = Instanciar_Tela_Lotes(_Item_Selecionado, Campo_Visualizar_Codigo)
                ' Same as the serial case: when lots are not required, editing is hidden and the
                ' screen only shows the item's lots.
                If Not Controlador.Exige_Lote Then
                    _Tela_Lote.Container_Edicao.Visibility = Visibility.Collapsed
                    _Tela_Lote.Stack_Botoes_Laterais.Visibility = Visibility.Collapsed
                End If
                AddHandler _Tela_Lote.Concluido,
                        Sub()
                            ' As in the serial case, the full quantity is counted before
                            ' confirming, and errors send focus back to the per-product code box.
                            _Item_Selecionado.Linha_Banco_Dados.Qtde_Conferir = _Item_Selecionado.Linha_Banco_Dados.Quantidade
                            Try
                                Controlador.Confirmar_Item_Conferencia(_Item_Selecionado)
                                Campo_Visualizar_Codigo.Focus()
                            Catch ex As Exception
                                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Foco_Acessibilidade:=Campo_Visualizar_Codigo)
                            End Try
                        End Sub

                ' Unlike the serial screen, the lot screen receives its item through Item_Atual
                ' after creation.
                _Tela_Lote.Item_Atual = _Item_Selecionado

                Exibir_Tela(_Tela_Lote, Tela_Raiz, Tela_Em_Si)

            Case Else
                ' Items without lots or serials are confirmed right away for their full quantity.
                _Item_Selecionado.Linha_Banco_Dados.Qtde_Conferir = _Item_Selecionado.Linha_Banco_Dados.Quantidade
                Try
                    Controlador.Confirmar_Item_Conferencia(_Item_Selecionado)
                Catch ex As Exception
                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Foco_Acessibilidade:=Campo_Visualizar_Codigo)
                End Try

        End Select
    End Sub

#Region "Evento Pesquisa de Prod_Serv - Lote"

    ''' <summary>
    ''' With the filter's "only with stock" box checked, the lot search lists only lots whose
    ''' Quantidade is above zero; unchecked, no filter is added.
    ''' </summary>
    Private Sub _Tela_Lote_Adiciona_Filtro(e As Tela_Busca_Basica_Adiciona_FiltroEventArgs(Of View_Prod_Serv_Lotes)) Handles _Tela_Lote.Adiciona_Filtro
        If _UC_Filtro_Busca.CheckBox_Somente_Com_Estoque.IsChecked Then
            e.Filtro = Function(L) L.Quantidade > 0
        End If
    End Sub

    ''' <summary>
    ''' Only the first selected lot is used, written to the current entry line; an empty or missing
    ''' selection changes nothing.
    ''' </summary>
    Private Sub _Tela_Lote_Selecionou_Entidade(Entidades_Selecionada As List(Of View_Prod_Serv_Lotes)) Handles _Tela_Lote.Selecionou_Entidade
        If Entidades_Selecionada Is Nothing OrElse Entidades_Selecionada.Count = 0 Then
            Exit Sub
        End If
        Dim Lote As View_Prod_Serv_Lotes = Entidades_Selecionada.First
        With Controlador.Controlador_Movimento.Controlador_Itens.Linha
            .Lote = Lote.Lote
        End With
    End Sub

    ''' <summary>
    ''' Only the first selected serial is used, written to the current entry line; an empty or
    ''' missing selection changes nothing.
    ''' </summary>
    Private Sub _Tela_Serie_Selecionou_Entidade(Entidades_Selecionada As List(Of View_Prod_Serv_Series)) Handles _Tela_Serie.Selecionou_Entidade
        If Entidades_Selecionada Is Nothing OrElse Entidades_Selecionada.Count = 0 Then
            Exit Sub
        End If
        Dim Serie As View_Prod_Serv_Series = Entidades_Selecionada.First
        With Controlador.Controlador_Movimento.Controlador_Itens.Linha
            .Serie = Serie.Serie
        End With
    End Sub
#End Region

#Region "Evento Pesquisa de Prod_Serv - Grade"

    ''' <summary>
    ''' Handles the close event of both the grade and the edition picker; closing lowers the flag
    ''' raised by the up-arrow handlers, so lookups resume.
    ''' </summary>
    Private Sub _Busca_Produto_Grade_Fechou_Janela() Handles _Busca_Produto_Grade.Fechou_Janela, _Busca_Produto_Edicao.Fechou_Janela
        _Nao_Validar_Busca_ProdServ = False
    End Sub

    ''' <summary>
    ''' The chosen grade's full code replaces the text of the box for the current mode and the
    ''' lookup runs again. The flag must be lowered before Localiza_Produto, which would otherwise
    ''' return False at once; focus goes to the reader OK button only when the product is found.
    ''' </summary>
    Private Sub _Busca_Produto_Grade_Selecionou_Grade(Grade_Selecionada As View_Prod_Serv_Grade) Handles _Busca_Produto_Grade.Selecionou_Grade
        Dim _Campo_Codigo As JaltaRioTextBox
        Dim _Tipo_Contagem As Enumerador.Teclado_Leitor_Contagem = Ex_Enumeradores.Ler_Item(Of Enumerador.Teclado_Leitor_Contagem, String)(Informar_Teclado_Leitor.SelectedValue.ToString(), False)

        _Campo_Codigo = Campo_Insere_Codigo
        If _Tipo_Contagem = Enumerador.Teclado_Leitor_Contagem.Por_Produto Then
            _Campo_Codigo = Campo_Visualizar_Codigo
        End If

        _Campo_Codigo.Text = Grade_Selecionada.Codigo
        _Nao_Validar_Busca_ProdServ = False

        _Campo_Codigo.Mensagem_Erro = ""
        If Localiza_Produto() Then
            B_Ok_Leitor.Focus()
        End If
    End Sub

#End Region

#Region "Evento Pesquisa de Prod_Serv - Edição"

    ''' <summary>
    ''' Edition counterpart of the grade selection, filling the box with the edition's
    ''' Codigo_Completo.
    ''' </summary>
    Private Sub _Busca_Produto_Edicao_Selecionou_Edicao(Edicao_Selecionada As View_Prod_Serv_Edicao) Handles _Busca_Produto_Edicao.Selecionou_Edicao
        Dim _Campo_Codigo As JaltaRioTextBox
        Dim _Tipo_Contagem As Enumerador.Teclado_Leitor_Contagem = Ex_Enumeradores.Ler_Item(Of Enumerador.Teclado_Leitor_Contagem, String)(Informar_Teclado_Leitor.SelectedValue.ToString(), False)

        _Campo_Codigo = Campo_Insere_Codigo
        If _Tipo_Contagem = Enumerador.Teclado_Leitor_Contagem.Por_Produto Then
            _Campo_Codigo = Campo_Visualizar_Codigo
        End If

        _Campo_Codigo.Text = Edicao_Selecionada.Codigo_Completo
        _Nao_Validar_Busca_ProdServ = False

        _Campo_Codigo.Mensagem_Erro = ""
        If Localiza_Produto() Then
            B_Ok_Leitor.Focus()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' On leaving the insert box with text, a found product routes focus: a serial item with
    ''' Exige_Serie goes to the serial box, a lot item with Exige_Lote to the lot box, anything else
    ''' to the reader OK button. An empty box does nothing, and when the product is not found focus
    ''' stays where the user moved it.
    ''' </summary>
    Private Sub Campo_Insere_Codigo_LostFocus(sender As Object, e As RoutedEventArgs) Handles Campo_Insere_Codigo.LostFocus
        If String.IsNullOrEmpty(Campo_Insere_Codigo.Text) Then
            Exit Sub
        End If

        If Localiza_Produto() Then
            Select Case Controlador.Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Tipo
                Case Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Serie)
                    If Controlador.Exige_Serie Then
                        Campo_Insere_Serie.Focus()
                    Else
                        B_Ok_Leitor.Focus()
                    End If
                Case Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Lote)
                    If Controlador.Exige_Lote Then
                        Campo_Insere_Lote.Focus()
                    Else
                        B_Ok_Leitor.Focus()
                    End If
                Case Else
                    B_Ok_Leitor.Focus()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Enter and Tab both run the lookup, but only Enter confirms at once when no lot or serial has
    ''' to be typed; Tab stops at the OK button. Handled suppresses the key's default move so focus
    ''' goes where the code sends it. Either key on an empty box starts a new line instead.
    ''' </summary>
    Private Sub Campo_Insere_Codigo_KeyDown(sender As Object, e As KeyEventArgs) Handles Campo_Insere_Codigo.KeyDown
        If e.Key = Key.Enter Or e.Key = Key.Tab Then
            If Not String.IsNullOrEmpty(Campo_Insere_Codigo.Text) Then
                e.Handled = True
                ' The typed code goes to the line first (the box gives its text on leaving), as the lot and serial boxes do.
                Campo_Insere_Codigo.GetBindingExpression(TextBox.TextProperty).UpdateSource()
                If Localiza_Produto() Then
                    Select Case Controlador.Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Tipo
                        Case Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Serie)
                            If Controlador.Exige_Serie Then
                                Campo_Insere_Serie.Focus()
                            Else
                                If e.Key = Key.Enter Then
                                    B_Ok_Click()
                                Else
                                    B_Ok_Leitor.Focus()
                                End If
                            End If
                        Case Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Lote)
                            If Controlador.Exige_Lote Then
                                Campo_Insere_Lote.Focus()
                            Else
                                If e.Key = Key.Enter Then
                                    B_Ok_Click()
                                Else
                                    B_Ok_Leitor.Focus()
                                End If
                            End If
                        Case Else
                            If e.Key = Key.Enter Then
                                B_Ok_Click()
                            Else
                                B_Ok_Leitor.Focus()
                            End If
                    End Select
                End If
            Else
                Controlador.Controlador_Movimento.Controlador_Itens.Nova_Linha()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Per-product box: lots and serials go through the launch buttons, which open the detail
    ''' screens, instead of the typing boxes, and the fallback target is the keyboard OK button.
    ''' </summary>
    Private Sub Campo_Visualizar_Codigo_LostFocus(sender As Object, e As RoutedEventArgs) Handles Campo_Visualizar_Codigo.LostFocus
        If String.IsNullOrEmpty(Campo_Visualizar_Codigo.Text) Then
            Exit Sub
        End If

        If Localiza_Produto() Then
            Select Case Controlador.Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Tipo
                Case Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Serie)
                    If Controlador.Exige_Serie Then
                        B_Lancar_Series.Focus()
                    Else
                        B_Ok_Teclado.Focus()
                    End If
                Case Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Lote)
                    If Controlador.Exige_Lote Then
                        B_Lancar_Lotes.Focus()
                    Else
                        B_Ok_Teclado.Focus()
                    End If
                Case Else
                    B_Ok_Teclado.Focus()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Same rules as Campo_Insere_Codigo_KeyDown, with the per-product focus targets: launch
    ''' buttons for required lots or serials and the keyboard OK button otherwise.
    ''' </summary>
    Private Sub Campo_Visualizar_Codigo_KeyDown(sender As Object, e As KeyEventArgs) Handles Campo_Visualizar_Codigo.KeyDown
        If e.Key = Key.Enter Or e.Key = Key.Tab Then
            If Not String.IsNullOrEmpty(Campo_Visualizar_Codigo.Text) Then
                e.Handled = True
                ' The typed code goes to the line first (the box gives its text on leaving), as the lot and serial boxes do.
                Campo_Visualizar_Codigo.GetBindingExpression(TextBox.TextProperty).UpdateSource()
                If Localiza_Produto() Then
                    Select Case Controlador.Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Tipo
                        Case Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Serie)
                            If Controlador.Exige_Serie Then
                                B_Lancar_Series.Focus()
                            Else
                                If e.Key = Key.Enter Then
                                    B_Ok_Click()
                                Else
                                    B_Ok_Teclado.Focus()
                                End If
                            End If
                        Case Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Lote)
                            If Controlador.Exige_Lote Then
                                B_Lancar_Lotes.Focus()
                            Else
                                If e.Key = Key.Enter Then
                                    B_Ok_Click()
                                Else
                                    B_Ok_Teclado.Focus()
                                End If
                            End If
                        Case Else
                            If e.Key = Key.Enter Then
                                B_Ok_Click()
                            Else
                                B_Ok_Teclado.Focus()
                            End If
                    End Select
                End If
            Else
                Controlador.Controlador_Movimento.Controlador_Itens.Nova_Linha()

            End If
        End If
    End Sub

    ''' <summary>
    ''' Shared by the lot and serial boxes. The box matching the current line's type pushes its text
    ''' to the line, and an empty box stops there, so Enter on an empty lot box does nothing. For a
    ''' line of any other type neither box is pushed and the confirmation runs directly.
    ''' </summary>
    Private Sub Campo_Serie_Lote_KeyDown(sender As Object, e As KeyEventArgs) Handles Campo_Insere_Serie.KeyDown, Campo_Insere_Lote.KeyDown
        If e.Key = Key.Enter Then
            e.Handled = True
            Select Case Controlador.Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Tipo
                Case Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Serie)
                    Campo_Insere_Serie.GetBindingExpression(TextBox.TextProperty).UpdateSource()
                    If String.IsNullOrEmpty(Campo_Insere_Serie.Text) Then Exit Sub
                Case Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Lote)
                    Campo_Insere_Lote.GetBindingExpression(TextBox.TextProperty).UpdateSource()
                    If String.IsNullOrEmpty(Campo_Insere_Lote.Text) Then Exit Sub
            End Select
            ' Focus moves to the reader OK button before the confirmation, the same state a click
            ' on it would leave.
            B_Ok_Leitor.Focus()
            B_Ok_Click()
        End If
    End Sub

    ''' <summary>
    ''' Runs the lookup silently, restoring the message flag right after. If the code lacks a grade
    ''' or an edition, the matching picker opens with the typed code and this box as target, Handled
    ''' stops the arrow's normal action, and the suppression flag keeps lookups off while the picker
    ''' is open. With neither flag set the arrow keeps its normal behavior.
    ''' </summary>
    Private Sub Campo_Insere_Codigo_Seta_Cima(sender As Object, e As Seta_CimaEventArgs) Handles Campo_Insere_Codigo.Seta_Cima
        _Exibir_Mensagem_Codigo_Incompleto = False
        Localiza_Produto()
        _Exibir_Mensagem_Codigo_Incompleto = True
        If _Controle_Produto_Grade Then
            e.Handled = True
            _Nao_Validar_Busca_ProdServ = True
            _Busca_Produto_Grade = New Tela_Busca_Produtos_Grade(Tela_Raiz, Tela_Em_Si, Campo_Insere_Quantidade, Campo_Insere_Codigo.Text, Campo_Insere_Codigo)
        ElseIf _Controle_Produto_Edicao Then
            e.Handled = True
            _Nao_Validar_Busca_ProdServ = True
            _Busca_Produto_Edicao = New Tela_Busca_Produtos_Edicao(Tela_Raiz, Tela_Em_Si, Campo_Insere_Quantidade, Campo_Insere_Codigo.Text, Campo_Insere_Codigo)
        End If
    End Sub

    ''' <summary>
    ''' Opens the general product search limited to every product type except services, three
    ''' records per page, prefilled with the box text. _Localizando is set first so lookups
    ''' triggered by focus leaving the box are skipped while the search is open.
    ''' </summary>
    Private Sub Campo_Insere_Codigo_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Campo_Insere_Codigo.Clicou_Lupa
        _Localizando = True

        _Pesquisa_Prod_Serv = New Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)("Produtos - Busca", {"Busca_Simples_ProdServ", "Busca_Media_ProdServ", "Busca_Completa_ProdServ"},
                                                                          "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New Tela_ProdServ_Busca_Filtro,
                                                                          Nothing, Nothing, False, False, New UC_ProdServ_Filtro_Texto_Adicional, "", "Últimos Acessados",
                                                                          Nothing, True, Nothing, False, S9_Ambiente.Ambiente.Versao_Shop.Todos,
                                                                          New Classe_ProdServ(False, False), Nothing, Nothing, "", Nothing)

        With _Pesquisa_Prod_Serv.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Tipo_Serie = True
            .Tipo_Normal = True
            .Tipo_Lote = True
            .Tipo_Grade = True
            .Tipo_Edicao = True
            .Tipo_Servico = False
            .Registros_Pagina = 3
        End With
        _Pesquisa_Prod_Serv.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Campo_Insere_Quantidade, Campo_Insere_Codigo.Text, Nothing, Campo_Insere_Codigo,
                                          False, True, True, True, True)
    End Sub

    ''' <summary>
    ''' Same up-arrow handling as the insert box, with the per-product box as the picker's source
    ''' and target.
    ''' </summary>
    Private Sub Campo_Visualizar_Codigo_Seta_Cima(sender As Object, e As Seta_CimaEventArgs) Handles Campo_Visualizar_Codigo.Seta_Cima
        _Exibir_Mensagem_Codigo_Incompleto = False
        Localiza_Produto()
        _Exibir_Mensagem_Codigo_Incompleto = True
        If _Controle_Produto_Grade Then
            e.Handled = True
            _Nao_Validar_Busca_ProdServ = True
            _Busca_Produto_Grade = New Tela_Busca_Produtos_Grade(Tela_Raiz, Tela_Em_Si, Campo_Insere_Quantidade, Campo_Visualizar_Codigo.Text, Campo_Visualizar_Codigo)
        ElseIf _Controle_Produto_Edicao Then
            e.Handled = True
            _Nao_Validar_Busca_ProdServ = True
            _Busca_Produto_Edicao = New Tela_Busca_Produtos_Edicao(Tela_Raiz, Tela_Em_Si, Campo_Insere_Quantidade, Campo_Visualizar_Codigo.Text, Campo_Visualizar_Codigo)
        End If
    End Sub

    ''' <summary>
    ''' Same product search as the insert box's magnifier, prefilled from and returning to the
    ''' per-product box.
    ''' </summary>
    Private Sub Campo_Visualizar_Codigo_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Campo_Visualizar_Codigo.Clicou_Lupa
        _Localizando = True

        _Pesquisa_Prod_Serv = New Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)("Produtos - Busca", {"Busca_Simples_ProdServ", "Busca_Media_ProdServ", "Busca_Completa_ProdServ"},
                                                                         "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New Tela_ProdServ_Busca_Filtro,
                                                                         Nothing, Nothing, False, False, New UC_ProdServ_Filtro_Texto_Adicional, "", "Últimos Acessados",
                                                                         Nothing, True, Nothing, False, S9_Ambiente.Ambiente.Versao_Shop.Todos,
                                                                         New Classe_ProdServ(False, False), Nothing, Nothing, "", Nothing)

        With _Pesquisa_Prod_Serv.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Tipo_Serie = True
            .Tipo_Normal = True
            .Tipo_Lote = True
            .Tipo_Grade = True
            .Tipo_Edicao = True
            .Tipo_Servico = False
            .Registros_Pagina = 3
        End With
        _Pesquisa_Prod_Serv.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Campo_Insere_Quantidade, Campo_Visualizar_Codigo.Text, Nothing, Campo_Visualizar_Codigo,
                                         False, True, True, True, True)
    End Sub

    ''' <summary>
    ''' The box to fill is chosen by the current mode, not by which magnifier opened the search, and
    ''' it takes focus even on cancel. Services are refused here as well as in the search filter.
    ''' </summary>
    Private Sub _Pesquisa_Prod_Serv_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Prod_Serv_Busca) Handles _Pesquisa_Prod_Serv.Terminou_Pesquisa
        _Localizando = False

        Dim _Campo_Codigo As JaltaRioTextBox
        Dim _Tipo_Contagem As Enumerador.Teclado_Leitor_Contagem = Ex_Enumeradores.Ler_Item(Of Enumerador.Teclado_Leitor_Contagem, String)(Informar_Teclado_Leitor.SelectedValue.ToString(), False)

        _Campo_Codigo = Campo_Insere_Codigo
        If _Tipo_Contagem = Enumerador.Teclado_Leitor_Contagem.Por_Produto Then
            _Campo_Codigo = Campo_Visualizar_Codigo
        End If

        _Campo_Codigo.Focus()

        If Cancelado Then
            Exit Sub
        End If

        If Entidade_Selecionada.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico) Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Não é permitido selecionar serviço para expedição.", Foco_Acessibilidade:=_Campo_Codigo)
            Exit Sub
        End If

        ' Moving focus to the quantity box after filling the text makes the code box lose focus,
        ' which fires its LostFocus handler and with it the lookup.
        _Campo_Codigo.Text = Entidade_Selecionada.Codigo
        Campo_Insere_Quantidade.Focus()

    End Sub

#End Region

#Region "Evento Click Menu Opções"
    ''' <summary>
    ''' Only MENU_CONFIGURAR_TELA is handled; other menu items pass through. The check uses the
    ''' permission read at construction, and the configuration screen receives this screen.
    ''' </summary>
    Private Sub Menu_Opcoes_Expedicao_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim _Item As String = Funcoes.Menus.Retorna_Menu_Clicado(CType(e.OriginalSource, JaltaRioMenuItem))
        Select Case _Item
            Case "MENU_CONFIGURAR_TELA"
                If Not _Permite_Abrir_Configuracao Then
                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para abrir a tela de configurações.", Foco_Acessibilidade:=B_Buscar)
                    Exit Sub
                End If
                Dim _UC_Confirg As UC_Expedicao_Configuracoes = New UC_Expedicao_Configuracoes(Me)
                Exibir_Tela(_UC_Confirg, Tela_Raiz, Tela_Em_Si)

        End Select
    End Sub
#End Region


#Region "Botões Navegação Tela"

    ''' <summary>
    ''' Picking a different sale: if one is loaded (Ordem above 0) and its expedição situation is
    ''' not Pendente, the user must confirm leaving it, and "Não" keeps it. Cancelling, picking
    ''' nothing or picking the sale already loaded changes nothing.
    ''' </summary>
    Private Sub _Pesquisa_Movimento_Saida_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As View_Movimento_Pesquisa) Handles _Pesquisa_Movimento_Saida.Terminou_Pesquisa
        If Not Cancelado Then
            If Entidade_Selecionada Is Nothing Then
                Exit Sub
            ElseIf Entidade_Selecionada.Sequencia = Controlador.Controlador_Movimento.Linha.Sequencia Then
                Exit Sub
            ElseIf Controlador.Controlador_Movimento.Linha.Ordem > 0 AndAlso
                Controlador.Controlador_Movimento.Linha.Situacao_Expedicao <> Ex_Enumeradores.Ler_Codigo(Enumerador.Movimento.Situacao_Expedicao.Pendente) Then
                If Dialogo_Modal.Mostrar("Atenção", "A expedição ainda não foi efetivada. Deseja sair assim mesmo?",
                         B_Buscar,
                         {"Sim", "Não"},
                         {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                         Botao_Cancelar:="Não") = "Não" Then
                    Exit Sub
                End If
            End If

            ' The current sale is cleared before the new one loads; the load is an Async Sub, so
            ' this handler returns before it finishes.
            Controlador.Limpar_Movimento()
            Carregar_Movimento_Saida_Selecionado(Entidade_Selecionada.Sequencia)
        End If
    End Sub

    ''' <summary>
    ''' Closing asks for confirmation only when the sale is in the Conferido situation and at least
    ''' one non-deleted item is checked; "Não" sets e.Cancelar and keeps the screen open. A
    ''' Conferido sale with no checked items closes without asking.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar

        If Controlador.Controlador_Movimento.Linha.Situacao_Expedicao = Ex_Enumeradores.Ler_Codigo(Enumerador.Movimento.Situacao_Expedicao.Conferido) AndAlso
            Controlador.Controlador_Movimento.Controlador_Itens.Lista_Produtos_Sem_Excluidos.Cast(Of Movimento_Item).Where(Function(Item) Item.Linha_Banco_Dados.Conferido_Expedicao).Any Then
            e.Cancelar = (Dialogo_Modal.Mostrar("Atenção", "A expedição ainda não foi efetivada. Deseja sair assim mesmo?",
                         B_Gravar,
                         {"Sim", "Não"},
                         {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                         Botao_Cancelar:="Não") = "Não")

        End If

    End Sub

#End Region

#Region "Evento Teclado Tela"

    ''' <summary>
    ''' Handled is set up front and cleared in Case Else, so only F1, F2, F3, F11 and Escape are
    ''' consumed and other keys keep routing to the controls. F2 and F11 act only when their button
    ''' is enabled, focusing it first; Escape closes only while Tela_Em_Si is enabled.
    ''' </summary>
    Private Sub Tela_Expedicao_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True
        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Key.F2
                If Not B_Gravar.IsEnabled Then
                    Exit Sub
                End If
                B_Gravar.Focus()
                B_Gravar_Click()
            Case Key.F3
                Campo_Busca.Focus()
            Case Key.F11
                If Not B_Buscar.IsEnabled Then
                    Exit Sub
                End If
                B_Buscar.Focus()
                B_Buscar_Click()
            Case Key.Escape
                If Not Tela_Em_Si.IsEnabled Then
                    Exit Sub
                End If
                Fechar(False)
            Case Else
                e.Handled = False
        End Select
    End Sub
#End Region

    ''' <summary>
    ''' A Static local in an instance method is kept per instance, so the sale search opens by
    ''' itself only on this screen's first Loaded event; later Loaded events do nothing.
    ''' </summary>
    Private Sub Tela_Expedicao_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Static _searchShown As Boolean = False
        If _searchShown Then
            Exit Sub
        End If

        _searchShown = True
        Exibir_Busca_Movimento_Saida()

    End Sub

#Region "Teclado"

    Private Sub B_Imprimir_Click(sender As Object, e As RoutedEventArgs) Handles B_Imprimir.Click
        ' The products of the sale being checked out, with what of each was checked, through the report layout.
        Dim Movimento = Controlador.Controlador_Movimento.Linha
        ' A report needs a loaded sale; Ordem 0 means none is loaded, and focus is sent to the
        ' search button.
        If Movimento Is Nothing OrElse Movimento.Ordem = 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Busque a saída a imprimir.", Foco_Acessibilidade:=B_Buscar)
            Exit Sub
        End If
        Dim Layout As New Modelo_Relatorio("Expedição")
        ' Columns are read by property path from each Movimento_Item: code and name from
        ' Linha_Banco_Dados, the quantity with the N3 format, i.e. three decimals, and the checked
        ' flag. The header carries the company name and the sale's Sequencia.
        Layout.Coluna("Linha_Banco_Dados.Codigo", "Código").Coluna("Linha_Banco_Dados.Nome", "Produto").Coluna("Quantidade", "Quantidade", "N3", True).
            Coluna("Linha_Banco_Dados.Conferido_Expedicao", "Conferido")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Saída") With {.Text = CStr(Movimento.Sequencia)})
        ' Retorno_Foco is set before Abrir, which takes the sale's non-deleted items.
        S9_Classes.Relatorio.Retorno_Foco = B_Imprimir
        S9_Classes.Relatorio.Abrir(Controlador.Controlador_Movimento.Controlador_Itens.Lista_Produtos_Sem_Excluidos, Layout)
    End Sub

    ''' <summary>
    ''' The balloon's animations are cancelled and the confirmation starts, without being awaited.
    ''' </summary>
    Private Sub Balao_Gravar_Verifica_Sucesso(sender As Object, e As JaltaRioBalaoAviso_Verifica_SucessoEventArgs) Handles Balao_Gravar.Verifica_Sucesso
        e.Cancelar_Animacoes = True
        Confirmar_Conferencia()
    End Sub

    ''' <summary>
    ''' Only starts the balloon; the confirmation runs in Balao_Gravar_Verifica_Sucesso.
    ''' </summary>
    Private Sub B_Gravar_Click() Handles B_Gravar.Click
        Balao_Gravar.Iniciar()
    End Sub

    ''' <summary>
    ''' Also run by F11 and after an expedição is cancelled.
    ''' </summary>
    Private Sub B_Buscar_Click() Handles B_Buscar.Click
        Funcoes.Limpa_Mensagens_Erro(Me)
        Exibir_Busca_Movimento_Saida()
    End Sub

#End Region

#Region "Metodos Nao Documentados"

    ''' <summary>
    ''' A mode change clears the list selection and error marks and, with a sale loaded, starts a
    ''' fresh line, so a code half entered under the previous mode is dropped.
    ''' </summary>
    Private Sub Informar_Teclado_Leitor_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Informar_Teclado_Leitor.SelectionChanged
        If Informar_Teclado_Leitor.SelectedItem Is Nothing Then
            Exit Sub
        End If
        If ListBox_Itens IsNot Nothing Then
            ListBox_Itens.SelectedItem = Nothing
        End If
        Funcoes.Limpa_Mensagens_Erro(Me)

        If Controlador.Controlador_Movimento IsNot Nothing Then
            If Not Controlador.Controlador_Movimento.Linha.Ordem = 0 Then
                Controlador.Controlador_Movimento.Controlador_Itens.Nova_Linha()
            End If
        End If

        ' The selector's value is a code string compared with the enum's code. Produto_Serv_Serie
        ' sets Qtde_Conferir to 1 and turns serial validation on; every other mode turns it off.
        Select Case Informar_Teclado_Leitor.SelectedValue
            Case Ex_Enumeradores.Ler_Codigo(Enumerador.Teclado_Leitor_Contagem.Produto_Serv_Serie)
                Controlador.Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Qtde_Conferir = 1
                Controlador.Validar_Series_Informadas = True
            Case Else
                Controlador.Validar_Series_Informadas = False
        End Select
    End Sub

    ''' <summary>
    ''' Editable lot screen for the current line, with focus returning to the lot launch button.
    ''' </summary>
    Private Sub B_Lancar_Lotes_Click(sender As Object, e As RoutedEventArgs) Handles B_Lancar_Lotes.Click
        Mostrar_Lotes(Controlador.Controlador_Movimento.Controlador_Itens.Linha, False, B_Lancar_Lotes)
    End Sub

    ''' <summary>
    ''' Editable serial screen for the current line, with focus returning to the serial launch
    ''' button.
    ''' </summary>
    Private Sub B_Lancar_Series_Click(sender As Object, e As RoutedEventArgs) Handles B_Lancar_Series.Click
        Mostrar_Series(Controlador.Controlador_Movimento.Controlador_Itens.Linha, False, B_Lancar_Series)
    End Sub

    ''' <summary>
    ''' Confirms the current line; shared by both OK buttons and by the key handlers. On success
    ''' focus returns to the code box of the current mode, ready for the next code.
    ''' </summary>
    Private Sub B_Ok_Click() Handles B_Ok_Teclado.Click, B_Ok_Leitor.Click
        Dim _Mensagem_Erro As String = ""
        Dim _Botao_Focar As Control = B_Ok_Teclado
        Dim _Tipo_Contagem As Enumerador.Teclado_Leitor_Contagem = Ex_Enumeradores.Ler_Item(Of Enumerador.Teclado_Leitor_Contagem, String)(Informar_Teclado_Leitor.SelectedValue.ToString(), False)

        ' The default focus target after an error is the keyboard OK button, or the reader OK
        ' button in Produto_Serv_Serie.
        If _Tipo_Contagem = Enumerador.Teclado_Leitor_Contagem.Produto_Serv_Serie Then
            _Botao_Focar = B_Ok_Leitor
        End If

        Try
            Controlador.Confirmar_Item_Conferencia(Controlador.Controlador_Movimento.Controlador_Itens.Linha)

            If _Tipo_Contagem = Enumerador.Teclado_Leitor_Contagem.Por_Produto Then
                Campo_Visualizar_Codigo.Focus()
            Else
                Campo_Insere_Codigo.Focus()
            End If

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            ' Validation errors are routed by Nome_Campo. In Produto_Serv_Serie the message is
            ' marked on the box to correct (serial, lot or code) and focus goes there; in other
            ' modes focus goes to the serial or lot launch button, or to the mode selector for a
            ' missing or already checked item. A missing lot in a keyboard mode sends focus to
            ' B_Lancar_Lotes.
            _Mensagem_Erro = ex.Message
            Select Case ex.Nome_Campo
                Case "Item Conferido Séries"
                    If _Tipo_Contagem = Enumerador.Teclado_Leitor_Contagem.Produto_Serv_Serie Then
                        Campo_Insere_Serie.Mensagem_Erro = ex.Message
                        _Botao_Focar = Campo_Insere_Serie
                    Else
                        _Botao_Focar = B_Lancar_Series
                    End If
                Case "Item Conferido Lotes"
                    If _Tipo_Contagem = Enumerador.Teclado_Leitor_Contagem.Produto_Serv_Serie Then
                        Campo_Insere_Lote.Mensagem_Erro = ex.Message
                        _Botao_Focar = Campo_Insere_Lote
                    Else
                        _Botao_Focar = B_Lancar_Lotes
                    End If
                Case "Item Inexistente"
                    If _Tipo_Contagem = Enumerador.Teclado_Leitor_Contagem.Produto_Serv_Serie Then
                        Campo_Insere_Codigo.Mensagem_Erro = ex.Message
                        _Botao_Focar = Campo_Insere_Codigo
                    Else
                        _Botao_Focar = Informar_Teclado_Leitor
                    End If
                Case "Item Conferido"
                    If _Tipo_Contagem = Enumerador.Teclado_Leitor_Contagem.Produto_Serv_Serie Then
                        Campo_Insere_Codigo.Mensagem_Erro = ex.Message
                        _Botao_Focar = Campo_Insere_Codigo
                    Else
                        _Botao_Focar = Informar_Teclado_Leitor
                    End If
            End Select
        Catch ex As Exception
            ' Any other exception keeps its message and the default focus target.
            _Mensagem_Erro = ex.Message
        End Try

        ' Every error beeps and then shows a dialog; success is silent.
        If Not String.IsNullOrEmpty(_Mensagem_Erro) Then
            Console.Beep()
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", _Mensagem_Erro, Foco_Acessibilidade:=_Botao_Focar)
        End If
    End Sub

    ''' <summary>
    ''' After "Sim", the stock effect is undone through Desefetiva_Estoque and the sale search
    ''' reopens; "Não" leaves everything as it was.
    ''' </summary>
    Private Sub B_Cancelar_Expedicao_Click(sender As Object, e As RoutedEventArgs) Handles B_Cancelar_Expedicao.Click
        Dim _Dialogo = New Dialogo(Tela_Raiz, Tela_Em_Si,
                                    "Atenção",
                                    "Esta operação não apagará a expedição, será necessário abri-lá novamente na tela de saída e confirmar sua movimentação. Deseja continuar?",
                                    Botoes:={"Sim", "Não"}, controles_para_ocultar_nome:={"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                    botao_cancelar:="Não", Foco_Acessibilidade:=B_Cancelar_Expedicao)
        AddHandler _Dialogo.Dialogo_Concluido,
            Sub(d, args)
                If d.Botao_Selecionado = "Não" Then
                    Exit Sub
                End If
                Try
                    ' A failure here shows a fixed message instead of the exception text.
                    Controlador.Controlador_Movimento.Desefetiva_Estoque()
                    B_Buscar_Click()
                Catch ex As Exception
                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Não foi possível cancelar esta expedição.", Foco_Acessibilidade:=B_Cancelar_Expedicao)
                End Try
            End Sub
    End Sub

#End Region


    ''' <summary>
    ''' Writes a Trace-level log entry for this screen under the S9_Telas module, with the current
    ''' branch's Ordem; the caller supplies the description and the log type.
    ''' </summary>
    Public Sub Grava_Log(Descricao As String, Tipo As S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log)
        S9_Utilitarios_Dados.Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.S9_Telas, Tela_Enum, Tipo,
                                                           Funcoes_Util_Dados.Nivel_Log.Trace, Descricao, 0, 0, "",
                                                           Ambiente.Filial_Atual.Instancia.Ordem, 0, False)
    End Sub

End Class
