' Lists outgoing movements through a Classe_Recebimento_Avulso controller, which is bound as the
' DataContext, and lets the user receive payment for the selected one. Receiving starts a checkout
' on the controller and builds a ReceiptPaymentScreen. That screen is fed with the movement's
' totals, retentions and sellers, the exit configuration's payment permissions and the
' restrictions from the items' price tables. Any failure during setup, or a cancel on the screen,
' releases the checkout. The same screen can also be embedded in another Grid with a fixed list of
' sequences, and in that mode closing it or getting an empty search result only hides it.
Imports JaltaRioControls
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports TXTextControl
Imports S9_Utilitarios_Dados
Imports S9_Classes

Imports S9_Ambiente
Imports S9_Ambiente.Ambiente
Imports S9_Excecao
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Dialogo
Imports S9_Classe_Dados
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes

Public Class Tela_Recebimento_Avulso
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    ''' <summary>
    ''' WithEvents is needed so the Pesquisa_Concluida handler below fires; this object holds the
    ''' result list, the selected item, the movement controller and the exit configuration.
    ''' </summary>
    Private WithEvents _Controlador As Classe_Recebimento_Avulso
    ''' <summary>
    ''' Replaced with a new instance on every Realiza_Recebimento, so Exibir_Parcelas, Exibir_Recibo
    ''' and Exibir_Notas only work after a receipt screen has been built.
    ''' </summary>
    Private WithEvents _Tela_Recebimento As ReceiptPaymentScreen
    ''' <summary>
    ''' Read once when the screen is constructed; later permission changes are not seen until the
    ''' screen is recreated.
    ''' </summary>
    Private _Permite_Abrir_Configuracao As Boolean = Classe_Permissoes_Telas_Configuracao.RECEBIMENTO_AVULSO
    ''' <summary>
    ''' Set only by Exibir_Sem_Menu; it turns the close button and an empty search result into a
    ''' hide animation instead of a close or a message.
    ''' </summary>
    Private _Exibiu_Sem_Menu As Boolean = False

    Public Sub New()

        ' Esta chamada é requerida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        _Controlador = New Classe_Recebimento_Avulso
        ' Bindings in the XAML resolve against the controller, so the DataContext must be set
        ' right after it is created.
        Me.DataContext = _Controlador

    End Sub
    ''' <summary>
    ''' The flag goes straight to the controller's constructor; otherwise this matches the
    ''' parameterless constructor.
    ''' </summary>
    Public Sub New(ByVal Pesquisar_Ao_Abrir As Boolean)

        ' Esta chamada é requerida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        _Controlador = New Classe_Recebimento_Avulso(Pesquisar_Ao_Abrir)
        Me.DataContext = _Controlador


    End Sub
    Public ReadOnly Property Controlador As Classe_Recebimento_Avulso
        Get
            Return _Controlador
        End Get
    End Property

    ''' <summary>
    ''' Turns validation off on the card, cheque and installment permissions, then turns the rules
    ''' back on through Transfere_Configuracoes_Tabela_Preco only when the movement's items point to
    ''' existing price tables.
    ''' </summary>
    Protected Sub Validar_Configuracoes_Financeiro_Tabela_Preco(ByVal Tela_Recebimento As ReceiptPaymentScreen)
        If Tela_Recebimento Is Nothing Then
            Return
        End If
        ' --- Verifica se os financeiros estão permitidos, via Tabela de Preço.
        Tela_Recebimento.Controlador.Controlador_Cartoes.Permissoes_Tabela_Preco.Validar = False
        Tela_Recebimento.Controlador.Controlador_Cheques.Permissoes_Tabela_Preco.Validar = False
        Tela_Recebimento.Controlador.Controlador_Parcelamento.Permissoes_Tabela_Preco.Validar = False

        ' Distinct collapses repeated tables, so items on tables 3, 3 and 7 give {3, 7}; deleted
        ' items are left out through Lista_Sem_Excluidos.
        Dim Lista_Tabelas_Preco = (From Item_Entrada As Movimento_Item In Controlador.Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos
                                   Select Item_Entrada.Linha_Banco_Dados.Ordem_Tabela_Preco).Distinct()
        If Not Lista_Tabelas_Preco.Any Then
            Return
        End If

        Dim Tabelas_Preco As Tabelas_Preco()
        ' ToArray runs the query inside the Using block, before the context is disposed; a lazy
        ' query would be enumerated after the connection is gone.
        Using bd As S9DbContext = S9DbContext.Conectar_S9_Real()
            Tabelas_Preco = (From T In bd.Set(Of Tabelas_Preco)()
                                    Where Lista_Tabelas_Preco.Contains(T.Ordem)).ToArray()
        End Using
        If Not Tabelas_Preco.Any Then
            Return
        End If
        ' --- Cartoes
        Tela_Recebimento.Controlador.Controlador_Cartoes.Permissoes_Tabela_Preco.Transfere_Configuracoes_Tabela_Preco(Tabelas_Preco)
        ' --- Cheques
        Tela_Recebimento.Controlador.Controlador_Cheques.Permissoes_Tabela_Preco.Transfere_Configuracoes_Tabela_Preco(Tabelas_Preco)
        ' --- Parcelamento
        Tela_Recebimento.Controlador.Controlador_Parcelamento.Permissoes_Tabela_Preco.Transfere_Configuracoes_Tabela_Preco(Tabelas_Preco)
    End Sub

    ''' <summary>
    ''' Validates the selection, locks the movement for checkout, builds and shows the receipt
    ''' screen, and only then attaches the cancel, before-receive and confirm handlers to that
    ''' instance.
    ''' </summary>
    Private Sub Realiza_Recebimento()
        ' B_Receber_Click catches this exception and turns the field name "Item Selecionado" into
        ' a friendly message.
        If Controlador.Item_Selecionado Is Nothing Then
            Throw New Excecoes.Validacao.Campo_Obrigatorio_Branco("Item Selecionado")
        End If

        ' This call sits outside the Try, so if starting the checkout throws,
        ' Libera_Movimento_Checkout is not called.
        Controlador.Inicia_Checkout()
        Try
        ' The configuration must be loaded before Preenche_Configuracoes_Tela reads
        ' Configuracao_Saida.
        Controlador.Carrega_Configuracoes_Tela_Recebimento()

        ' The receipt screen works on the movement controller's own collection of payment forms.
        _Tela_Recebimento = New ReceiptPaymentScreen(Controlador.Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento, Nothing, Nothing)

        With _Tela_Recebimento
            .Margin = New Thickness(35, 50, 35, 50)
            ' The movement is loaded first, because every later line reads
            ' Controlador_Movimento.Linha.
            Controlador.Controlador_Movimento.Acha1(Controlador.Item_Selecionado.Ordem, True, False)
            .Controlador.Acha1(Controlador.Item_Selecionado.Ordem)
            ' The default cash register is set before Preenche_Configuracoes_Tela, which uses it
            ' to look up whether this employee may change the register.
            .Controlador.Detalhe_Caixa.Valor_Salvar = Controlador.Configuracao_Saida.ORDEM_CAIXA_PADRAO
        End With

        ' Monta a tela de Recebimento
        Preenche_Configuracoes_Tela()

        ' An existing first entry is reused and every other entry is dropped, so the list ends up
        ' holding exactly one account entry for this movement.
        Dim Informacoes_Contas As Informacoes_Contas_Recebimento_Pagamento
        If _Tela_Recebimento.Controlador.Lista_Informacoes_Contas.Count = 0 Then
            Informacoes_Contas = New Informacoes_Contas_Recebimento_Pagamento()
        Else
            Informacoes_Contas = _Tela_Recebimento.Controlador.Lista_Informacoes_Contas.FirstOrDefault
            _Tela_Recebimento.Controlador.Lista_Informacoes_Contas.Clear()
        End If
        Informacoes_Contas.Valor_Conta = Controlador.Controlador_Movimento.Linha.Preco_Final_Somado
        ' Retention is the sum of the four withheld taxes; for example COFINS 3.00 + PIS 0.65 +
        ' CSLL 1.00 + IR 1.50 gives 6.15.
        Informacoes_Contas.Valor_Retencao = Controlador.Controlador_Movimento.Linha.Retencao_COFINS + Controlador.Controlador_Movimento.Linha.Retencao_PIS + Controlador.Controlador_Movimento.Linha.Retencao_CSLL + Controlador.Controlador_Movimento.Linha.IR_Valor
        Informacoes_Contas.Ordem_Cli_For = Controlador.Controlador_Movimento.Linha.Ordem_Cli_For
        _Tela_Recebimento.Controlador.Lista_Informacoes_Contas.Add(Informacoes_Contas)

        _Tela_Recebimento.Controlador.Sequencia_Movimento_Primario = Controlador.Controlador_Movimento.Linha.Sequencia
        _Tela_Recebimento.Controlador.Ordem_Vendedor1 = Controlador.Controlador_Movimento.Linha.Ordem_Vendedor1
        _Tela_Recebimento.Controlador.Ordem_Vendedor2 = Controlador.Controlador_Movimento.Linha.Ordem_Vendedor2

        ' This runs after Preenche_Configuracoes_Tela, so the price-table rules are layered on top
        ' of the permissions copied from the configuration.
        Validar_Configuracoes_Financeiro_Tabela_Preco(_Tela_Recebimento)

        Modulo_Animacoes.Exibir_Tela(_Tela_Recebimento, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Sub() _Tela_Recebimento.Caixa_Busca.Focus(), Nothing, True, Nothing)
        Catch
            Controlador.Libera_Movimento_Checkout()
            Throw
        End Try
        ' The handlers are attached after the screen is shown and outside the Try; cancelling
        ' releases the checkout taken above.
        AddHandler _Tela_Recebimento.Cancelou, Sub() Controlador.Libera_Movimento_Checkout()
        ' Item lines, ICMS substitution and accessory expenses are sent to the receipt screen only
        ' when part of the value goes to the customer's account (Conta_Caderno_Valor greater than
        ' zero).
        AddHandler _Tela_Recebimento.Antes_Receber, Sub()
                                                        If _Tela_Recebimento.Controlador.Linha.Conta_Caderno_Valor > 0 Then
                                                            _Tela_Recebimento.Controlador.Lista_Itens_Movimento = (From Prod_Serv As Movimento_Item In Controlador.Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos
                                                                                                                   Select Prod_Serv.Linha_Banco_Dados).ToList()
                                                            _Tela_Recebimento.Controlador.ICMS_Substituicao_Referente_Saida = Controlador.Controlador_Movimento.Linha.ICMS_Subst_Valor_Somado
                                                            _Tela_Recebimento.Controlador.Despesa_Acessoria_Referente_Saida = Controlador.Controlador_Movimento.Linha.Despesa_Acessoria
                                                        End If
                                                    End Sub
        ' An Async Sub cannot pass exceptions to whoever raised the event, so a failure in
        ' Receber_Parcela is caught here and handed to the receipt screen's own handler.
        AddHandler _Tela_Recebimento.Confirmou, Async Sub()
                                                    Try
                                                        Await _Tela_Recebimento.Receber_Parcela()
                                                    Catch ex As Exception
                                                        _Tela_Recebimento.Tratar_Excecao(ex)
                                                    End Try
                                                End Sub

    End Sub
    ''' <summary>
    ''' Builds five lists in step from Lista_Informacoes_Contas, so position i in each list
    ''' describes the same account entry.
    ''' </summary>
    Private Async Function Exibir_Parcelas() As Task
        With _Tela_Recebimento.Controlador
            Await Visualizar_Conta(Controlador.Controlador_Movimento, .Lista_Informacoes_Contas.Select(Function(x) x.Ordem_Conta).ToList, .Lista_Informacoes_Contas.Select(Function(x) x.Sequencia_Conta_Financeiro).ToList, .Lista_Informacoes_Contas.Select(Function(x) x.QTDE_Parc).ToList, .Lista_Informacoes_Contas.Select(Function(x) x.Sub_Seq).ToList, Tela_Raiz, Tela_Em_Si, Centraliza_Conta_Financeiro_Cliente, .Sequencia_Movimento_Primario, 1)
        End With
    End Function
    ''' <summary>
    ''' Passes the receipt order of every account entry held by the current receipt screen.
    ''' </summary>
    Private Async Function Exibir_Recibo() As Task
        Await Visualizar_Recibo(Controlador.Controlador_Movimento, _Tela_Recebimento.Controlador.Lista_Informacoes_Contas.Select(Function(x) x.Ordem_Recibo).ToList, Tela_Raiz, Tela_Em_Si, Centraliza_Recibo)
    End Function
    Private Async Function Exibir_Notas() As Task

        With _Tela_Recebimento.Controlador

        ' Only entries that have a primary movement are kept; entries holding 12, Nothing and 15
        ' give [12, 15].
        Dim Ordens_Movimentos_Entrada As Integer() = (.Lista_Informacoes_Contas.Where(Function(x) x.Ordem_Mov_Prim IsNot Nothing).Select(Function(x) x.Ordem_Mov_Prim.Value)).ToArray()

            Await Visualizar_Notas(Controlador.Controlador_Movimento, Ordens_Movimentos_Entrada, Tela_Raiz, Tela_Em_Si, Centraliza_Nota)

        End With
    End Function
    ''' <summary>
    ''' Copies the exit configuration's payment options into the receipt screen's settings, then
    ''' uses those settings to decide which tabs are visible.
    ''' </summary>
    Private Sub Preenche_Configuracoes_Tela()
        Dim Tem_Conta = Controlador.Controlador_Movimento.Controlador_Cli_For.Linha.Tem_Conta
        With _Tela_Recebimento.Controlador.Configuracoes
            .Permite_Vale = Controlador.Configuracao_Saida.TIPOS_RECEBIMENTO_POSSIVEIS_VALE
            ' The account option needs both the configuration flag and a customer who has an
            ' account.
            .Permite_Conta_Caderno = Controlador.Configuracao_Saida.TIPOS_RECEBIMENTO_POSSIVEIS_CONTA_CLIENTE And Tem_Conta
            .Permite_Boleto = Controlador.Configuracao_Saida.TIPOS_RECEBIMENTO_POSSIVEIS_BOLETO
            .Permite_Carne = Controlador.Configuracao_Saida.TIPOS_RECEBIMENTO_POSSIVEIS_CARNE
            .Permite_Carteira = Controlador.Configuracao_Saida.TIPOS_RECEBIMENTO_POSSIVEIS_CARTEIRA
            .Permite_Cheque = Controlador.Configuracao_Saida.TIPOS_RECEBIMENTO_POSSIVEIS_CHEQUE
            .Permite_Cheque_Cliente = False
            .Permite_Cartao_Credito = Controlador.Configuracao_Saida.TIPOS_RECEBIMENTO_POSSIVEIS_CARTAO_CREDITO
            .Permite_Cartao_Debito = Controlador.Configuracao_Saida.TIPOS_RECEBIMENTO_POSSIVEIS_CARTAO_DEBITO
            .Permite_Cartao_Convenio = Controlador.Configuracao_Saida.TIPOS_RECEBIMENTO_POSSIVEIS_CARTAO_CONVENIO
            .Permite_Conta_Bancaria = Controlador.Configuracao_Saida.TIPOS_RECEBIMENTO_POSSIVEIS_CONTA_BANCARIA
            .Permite_Credito = Controlador.Configuracao_Saida.TIPOS_RECEBIMENTO_POSSIVEIS_CREDITO_ANTERIOR_CLIENTE
            .Permite_Troca_Produto = True
            ' If a configured value cannot be converted to Int32, the exception reaches the Catch
            ' in Realiza_Recebimento, which releases the checkout.
            .Parcelamento_Maxima_Parcelas = Convert.ToInt32(Controlador.Configuracao_Saida.PARCELAMENTO_QUANTIDADE_MAXIMA_PARCELAS)
            .Parcelamento_Maxima_Dias = Convert.ToInt32(Controlador.Configuracao_Saida.PARCELAMENTO_QUANTIDADE_MAXIMA_DIAS)
            .Parcelamento_Permite_Alterar_Tipo_Parcelamento = Controlador.Configuracao_Saida.PARCELAMENTO_PERMITE_ALTERAR_TIPO_PARCELAMENTO
            .Parcelamento_Permite_Alterar_Intervalo = Controlador.Configuracao_Saida.PARCELAMENTO_PERMITE_ALTERAR_INTERVALO_PADRAO
            .Parcelamento_Prazo = Convert.ToInt32(Controlador.Configuracao_Saida.PARCELAMENTO_PRAZO_PADRAO)
            ' The configured text is mapped to the enum item of the interval unit; the same call
            ' maps the installment type and the cheque interval below.
            .Parcelamento_Tipo_Intervalo = Ex_Enumeradores.Ler_Item(Of Enumerador.Financeiro.Unidade_Medida_Intervalo, String)(Controlador.Configuracao_Saida.PARCELAMENTO_TIPO_INTERVALO, False)
            .Parcelamento_Tipo_Parcelamento = Ex_Enumeradores.Ler_Item(Of Enumerador.Financeiro.Tipos_Conta, String)(Controlador.Configuracao_Saida.PARCELAMENTO_TIPO_PARCELAMENTO, False)
            ' A configured maximum of 0 is treated as 1 instalment; for example 0 gives 1 and 6
            ' gives 6.
            .Cartoes_Maxima_Parcelas = If(Controlador.Configuracao_Saida.QTDE_MAX_PARCELAS_CARTAO_CREDITO <> 0, Controlador.Configuracao_Saida.QTDE_MAX_PARCELAS_CARTAO_CREDITO, 1)
            .Cheques_Quantidade_Maxima = Controlador.Configuracao_Saida.CHEQUES_QTDE_MAXIMA_CHEQUES
            .Cheques_Maxima_Dias = Controlador.Configuracao_Saida.CHEQUES_PRAZO_MAXIMO_DIAS
            .Cheques_Permite_Alterar_Intervalo = Controlador.Configuracao_Saida.CHEQUES_PERMITE_ALTERAR_INTERVALO_PADRAO
            .Cheques_Prazo = Controlador.Configuracao_Saida.CHEQUES_PRAZO_PADRAO
            .Cheques_Tipo_Intervalo = Ex_Enumeradores.Ler_Item(Of Enumerador.Financeiro.Unidade_Medida_Intervalo, String)(Controlador.Configuracao_Saida.CHEQUES_TIPO_INTERVALO, False)
            .Pergunta_Se_Troco_Transforma_Em_Credito = Controlador.Configuracao_Saida.PERGUNTA_TRANSFROMAR_TROCO_EM_CREDITO
            .Permite_Recebimento_Maior_Que_Total = True
            Dim Funcionario_Caixa_Padrao_Permite_Alterar As Boolean = True
            Dim Funcionarios_Caixas_Padrao As Classe_Funcionarios_Caixas_Padrao

            ' The per-employee record is read only when a default cash register was set; without
            ' one, the employee side of the check stays True.
            If Not _Tela_Recebimento.Controlador.Detalhe_Caixa.Valor_Salvar Is Nothing Then
                Dim Ordem_Caixa As Integer = _Tela_Recebimento.Controlador.Detalhe_Caixa.Valor_Salvar
                Funcionarios_Caixas_Padrao = New Classe_Funcionarios_Caixas_Padrao()
                Funcionarios_Caixas_Padrao.Acha1(Usuario_Atual.Instancia.Ordem, Filial_Atual.Instancia.Ordem, Ordem_Caixa)
                Funcionario_Caixa_Padrao_Permite_Alterar = Funcionarios_Caixas_Padrao.Linha.Permite_Alterar
            End If
            ' Changing the register is allowed when both the configuration and the employee record
            ' allow it; otherwise it is allowed only for a superuser. For example, a configuration
            ' set to True with an employee record set to False gives False unless the user is a
            ' superuser.
            .Permite_Alterar_Caixa = If(Controlador.Configuracao_Saida.ALTERAR_CAIXA_PADRAO AndAlso Funcionario_Caixa_Padrao_Permite_Alterar, True, If(Usuario_Atual.Instancia.Superusuario, True, False))
        End With

        With _Tela_Recebimento
            .Exibe_Grid_Data_Quitacao = False
            .Permite_Resumo = False
            ' The card tab shows if credit, convenio or debit is permitted, and the installment
            ' tab if boleto, carnê or carteira is permitted.
            .Exibe_Aba_Cartao = If(.Controlador.Configuracoes.Permite_Cartao_Credito, True, If(.Controlador.Configuracoes.Permite_Cartao_Convenio, True, .Controlador.Configuracoes.Permite_Cartao_Debito))
            .Exibe_Aba_Parcelamento = If(.Controlador.Configuracoes.Permite_Boleto, True, If(.Controlador.Configuracoes.Permite_Carne, True, .Controlador.Configuracoes.Permite_Carteira))
            .Exibe_Aba_Cheque = .Controlador.Configuracoes.Permite_Cheque


        End With

    End Sub
    ''' <summary>
    ''' Embeds this screen in the given containers with its search controls hidden, limits the
    ''' search to the given sequences and runs it.
    ''' </summary>
    Public Sub Exibir_Sem_Menu(ByVal Container As System.Windows.Controls.Grid, ByVal Container_Desabilitar As System.Windows.Controls.Grid, ByVal Sequencias_Exibir As IEnumerable(Of Integer), Optional ByVal Thickness As Thickness? = Nothing)

        ' Set before anything else so that Antes_Fechar and Pesquisa_Concluida switch to hiding
        ' the screen.
        _Exibiu_Sem_Menu = True

        Grid_Conteudo.IsEnabled = True

        Botoes_Controle_Tela.Mostrar_Chanfro = False
        Botoes_Controle_Tela.Mostra_Fechar = True
        Botoes_Controle_Tela.Mostra_Maximizar_Restaurar = False
        Botoes_Controle_Tela.Mostra_Minimizar = False
        Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False

        Texto_Sequencia.Visibility = Visibility.Collapsed
        Sequencia.Visibility = Visibility.Collapsed
        B_Buscar_Sequencia.Visibility = Visibility.Collapsed
        Icone_Corporate.Visibility = Visibility.Collapsed
        B_Atualizar.Visibility = Visibility.Collapsed
        Faixa_Cinza.Visibility = Visibility.Collapsed

        Me.MinHeight = 500
        Me.MinWidth = 880
        ' If no padding is given, a padding of 5 on every side is used.
        If Not Thickness.HasValue Then
            Me.Padding = New Thickness(5)
        Else
            Me.Padding = Thickness
        End If

        ' The sequences are stored before the search below, which runs after this assignment.
        Controlador.Sequencias = Sequencias_Exibir

        ' The screen is shown and searched only when both containers are given; otherwise it is
        ' only configured.
        If Not Container Is Nothing And Not Container_Desabilitar Is Nothing Then
            Modulo_Animacoes.Exibir_Tela(Me, Container, Container_Desabilitar, True, 10, 0, True, Nothing, Nothing, True, Nothing)
            Controlador.Pesquisar_Saidas_Apos_Entrega()
        End If
    End Sub
    ''' <summary>
    ''' After a sort, the template column highlights the customer code when sorted by
    ''' Codigo_Cli_For, and the name for any other sort.
    ''' </summary>
    Private Sub DataGrid_Resultados_Alterou_Ordenacao(ByVal coluna As Object, ByVal e As Alterou_OrdenacaoEventArgs) Handles DataGrid_Resultados.Alterou_Ordenacao
        If TypeOf e.Coluna Is JaltaRioDataGridColuna_Template Then
            Dim Coluna_Template As JaltaRioDataGridColuna_Template = e.Coluna
            If e.SortMemberPath = "Codigo_Cli_For" Then
                Coluna_Template.CellTemplate = Me.FindResource("Template_Cliente_Destaque_Codigo")
            Else
                Coluna_Template.CellTemplate = Me.FindResource("Template_Cliente_Destaque_Nome")
            End If
        End If
    End Sub
    ''' <summary>
    ''' In embedded mode the close is cancelled and the screen is animated out instead.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_Antes_Fechar(ByVal sender As Object, ByVal e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        If _Exibiu_Sem_Menu Then
            e.Cancelar = True
            Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Dispatches on the name of the clicked menu item.
    ''' </summary>
    Private Sub Menu_Opcoes_Click_1(sender As Object, e As RoutedEventArgs)
        Dim Menu_Clicado = Funcoes.Menus.Retorna_Menu_Clicado(e.OriginalSource)
        Select Case Menu_Clicado
            Case "MENU_CONFIGURAR_TELA"
                ' Without permission, a dialog anchored on Menu_Opcoes is shown and the
                ' configuration screen is not opened.
                If Not _Permite_Abrir_Configuracao Then
                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si,
                           "Atenção",
                           "O funcionário '" & Usuario_Atual.Instancia.Apelido & "' não tem permissão para abrir a tela de configurações.",
                           Nothing, Nothing, False, "",
                           Tamanhos_Dialogo_Modal.Pequeno,
                           Nothing,
                           Menu_Opcoes,
                           Nothing, "", TextAlignment.Center, False, True, False)
                    Exit Select
                End If

                Dim UC As New UC_Recebimento_Avulso_Configuracao()

                ' Tela_Pai gives the configuration control a reference back to this screen.
                UC.Tela_Pai = Me
                Modulo_Animacoes.Exibir_Tela(UC, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Sub() UC.MoveFocus(New Input.TraversalRequest(Input.FocusNavigationDirection.Next)), Nothing, True, Nothing)
            Case "B_IMPRIMIR_NOTA"
                Enviar_Notas()
        End Select
    End Sub
    ''' <summary>
    ''' Also reached through F6, which calls it directly.
    ''' </summary>
    Private Async Sub B_Atualizar_Click() Handles B_Atualizar.Click
        Await _Controlador.Pesquisar()
    End Sub
    ''' <summary>
    ''' On success it returns early; every failure falls through to a single dialog, whose focus
    ''' target and text depend on the exception.
    ''' </summary>
    Private Sub B_Receber_Click() Handles B_Receber.Click
        Dim Menssagem_Dialogo = ""
        Dim Campo As Object = B_Receber
        Try
            Realiza_Recebimento()
            Return
        Catch ex1 As Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Only "Item Selecionado" is mapped; any other field name leaves the message empty.
            Select Case ex1.Nome_Campo
                Case "Item Selecionado"
                    Campo = B_Receber
                    Menssagem_Dialogo = "Selecione uma saída para recebê-la."
            End Select
        Catch ex As Exception
            Menssagem_Dialogo = ex.Message
        End Try

        S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Menssagem_Dialogo, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Campo, Nothing, "", TextAlignment.Center, False, True, False)
    End Sub
    Private Sub Tela_Recebimento_Avulso_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyDown

        ' The event is marked handled first, and Case Else clears it, so keys that have no
        ' shortcut keep routing.
        e.Handled = True

        Select Case e.Key
            Case Input.Key.F1
                S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Input.Key.F2
                ' Each shortcut checks the button state, so a disabled button cannot be triggered
                ' from the keyboard.
                If B_Receber.IsEnabled Then
                    B_Receber_Click()
                End If
            Case Input.Key.F4
                If B_Mostrar_Venda.IsEnabled Then
                    B_Mostrar_Venda_Click()
                End If
            Case Input.Key.F6
                ' F6 also needs the button to be visible, because Exibir_Sem_Menu collapses
                ' B_Atualizar.
                If B_Atualizar.IsEnabled AndAlso B_Atualizar.IsVisible Then
                    B_Atualizar_Click()
                End If
            Case Input.Key.Escape
                If Botoes_Controle_Tela.IsEnabled Then
                    Botoes_Controle_Tela.Fechar()
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub
    ''' <summary>
    ''' Opens the linked movement view for the selected exit and returns focus to this button when
    ''' that view closes; errors are reported the same way as in B_Receber_Click.
    ''' </summary>
    Public Sub B_Mostrar_Venda_Click() Handles B_Mostrar_Venda.Click
        Dim Menssagem_Dialogo = ""
        Dim Campo As Object = B_Mostrar_Venda


        Try
            If Controlador.Item_Selecionado Is Nothing Then
                Throw New Excecoes.Validacao.Campo_Obrigatorio_Branco("Item Selecionado")
            End If
            Dim Link_Movimento As New Tela_Link_Movimento(Controlador.Item_Selecionado.Ordem, True, False)
            Modulo_Animacoes.Exibir_Tela(Link_Movimento, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Sub() Link_Movimento.B_Voltar.Focus(), New Thickness(10, 35, 10, 35), True, Nothing)

            AddHandler Link_Movimento.Fechou_Tela, Sub()
                                                       Me.B_Mostrar_Venda.Focus()
                                                   End Sub
            Return
        Catch ex1 As Excecoes.Validacao.Campo_Obrigatorio_Branco
            Select Case ex1.Nome_Campo
                Case "Item Selecionado"
                    Campo = B_Mostrar_Venda
                    Menssagem_Dialogo = "Selecione uma saída para continuar. Favor Corrigir."
            End Select
        Catch ex As Exception
            Menssagem_Dialogo = ex.Message
        End Try
        S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Menssagem_Dialogo, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Campo, Nothing, "", TextAlignment.Center, False, True, False)
    End Sub
    Private Sub Tela_Recebimento_Avulso_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local keeps its value between calls on this instance, so focus moves to the
        ' sequence search only on the first Loaded, not when the screen is loaded again.
        Static _loadedOnce As Boolean
        If _loadedOnce Then Return
        _loadedOnce = True
        B_Buscar_Sequencia.Focus()
    End Sub
    Private Sub B_Buscar_Sequencia_Click(sender As Object, e As RoutedEventArgs) Handles B_Buscar_Sequencia.Click
        ' The sequence search screen receives this screen's controller, so its results go into the
        ' same list.
        Dim Tela_Seq = New Tela_Recibemento_Avulso_Pesquisa_Seq(Controlador)
        Modulo_Animacoes.Exibir_Tela(Tela_Seq, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Sub() Tela_Seq.Text_Sequencia.Focus(), Nothing, True, Nothing)
    End Sub
    Private Sub _Controlador_Pesquisa_Concluida(ByVal sender As Object, ByVal e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles _Controlador.Pesquisa_Concluida
        ' BeginInvoke queues the check on this screen's Dispatcher, so the dialog or hide
        ' animation runs on the UI thread.
        Me.Dispatcher.BeginInvoke(Sub()
                                      ' An empty result hides the screen in embedded mode;
                                      ' otherwise it shows a message whose focus returns to
                                      ' B_Atualizar.
                                      If _Controlador.Lista.Count = 0 Then
                                          If _Exibiu_Sem_Menu Then
                                              Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)
                                          Else
                                              S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Nenhum registro encontrado.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Atualizar, Nothing, "", TextAlignment.Center, False, True, False)
                                          End If
                                      End If
                                  End Sub)
    End Sub
#Region "Padrao"
    ''' <summary>
    ''' Writes a general log entry tagged with this screen's origin, the current record's Ordem and
    ''' the current branch.
    ''' </summary>
    Public Sub Grava_Log(ByVal Descricao As String, ByVal Tipo As Funcoes_Util_Dados.Tipo_Log)
        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Geral,
                                 Tela_Enum,
                                 Tipo,
                                 Funcoes_Util_Dados.Nivel_Log.StandBy,
                                 Descricao, Controlador.Linha.Ordem, 0, "", Filial_Atual.Instancia.Ordem, 0, False)
    End Sub
    ''' <summary>
    ''' The same origin value is used to open the F1 help and to tag log entries.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs
        Get
            Return Enumerador.Tela_Origem_Logs.Recebimento_Avulso
        End Get
    End Property
#End Region

End Class
