' Fiscal variant of the market-layout outgoing movement screen. It creates the special fiscal
' movement controller, subscribes to that controller's coupon-cancel, TEF and beneficiary-entity
' events, and answers each of them with a modal dialog. Search, save, client editing, closing and
' payment confirmation are overridden so that a coupon still open in the fiscal printer must be
' cancelled first, or blocks the action. DAV and DAV-OS saves go through extra data or client-data
' dialogs and start a new movement once saved. Pre-sales above the branch limit require a client
' document, and several steps are skipped when the fiscal environment is registration-only.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Movimento
Imports S9_Ambiente.Enumerador.Movimento.Telas
Imports S9_Classe_Dados
Imports S9_Classe_Dados.S9DbContext
Imports S9_Classes
Imports S9_Classes.Impressora_Fiscal
Imports S9_Excecao.Excecoes.Movimento
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Funcoes.Tamanhos_Dialogo_Modal

Partial Public Class Tela_Movimento_Layout_Saida_Mercado_Fiscal
    Inherits Tela_Movimento_Layout_Saida_Mercado

#Region " PROPRIEDADES "

    ''' <summary>
    ''' Holds the configuration screen last opened by Chama_Tela_Configuracoes. Each call replaces
    ''' it with a new instance.
    ''' </summary>
    Private _Tela_Configuracoes As Tela_Saidas_Configuracoes_Principal_Fiscal

    ''' <summary>
    ''' Re-types the base controller as the fiscal controller. The cast succeeds because
    ''' Instanciar_Controlador_Movimento creates a subclass of this type.
    ''' </summary>
    Public Shadows ReadOnly Property Controlador_Movimento As Classe_Movimento_Saida_Tela_Saida_Fiscal
        Get
            Return DirectCast(MyBase.Controlador_Movimento, Classe_Movimento_Saida_Tela_Saida_Fiscal)
        End Get
    End Property

    ''' <summary>
    ''' Casts the same controller instance again, this time to the special fiscal type that
    ''' Instanciar_Controlador_Movimento creates. Both properties therefore return one object under
    ''' two static types.
    ''' </summary>
    Public ReadOnly Property Controlador_Movimento_Tela_Saida_Especial As Classe_Movimento_Saida_Tela_Saida_Especial_Fiscal
        Get
            Return DirectCast(Controlador_Movimento, Classe_Movimento_Saida_Tela_Saida_Especial_Fiscal)
        End Get
    End Property

#End Region

#Region " CONSTRUTORES "

    ''' <summary>
    ''' Wires two handlers. One runs for the header's before-close routed event, so closing can be
    ''' vetoed while a coupon is open. The other runs for Loaded.
    ''' </summary>
    Public Sub New(Tipo_Tela As Telas_Movimento)
        MyBase.New(Tipo_Tela)
        Me.AddHandler(JaltaRioControls.JaltaRioCabecalho.Antes_FecharEvent, New JaltaRioControls.ControleTelaEventHandler(AddressOf Antes_Fechar))
        AddHandler Me.Loaded, AddressOf Tela_Movimento_Saida_Fiscal_Loaded
    End Sub

#End Region

#Region " METODOS AUXILIARES "

    ''' <summary>
    ''' Decides the concrete controller for this screen. Every property cast in this class depends
    ''' on it returning the special fiscal controller.
    ''' </summary>
    Protected Overrides Function Instanciar_Controlador_Movimento() As Classe_Movimento
        Return New Classe_Movimento_Saida_Tela_Saida_Especial_Fiscal(_Tipo_Tela)
    End Function

    ''' <summary>
    ''' The base registration runs first, so Controlador_Movimento is already set when these
    ''' handlers attach. The controller raises these events to ask the screen for confirmations and
    ''' status updates.
    ''' </summary>
    Protected Overrides Sub Instanciou_Controlador_Movimento(Controlador As Classe_Movimento)
        MyBase.Instanciou_Controlador_Movimento(Controlador)

        AddHandler Controlador_Movimento.Antes_Cancela_Cupom_Fiscal, AddressOf Controlador_Antes_Cancela_Cupom_Fiscal
        AddHandler Controlador_Movimento.TEF_Confirmar_Acao_Usuario, AddressOf TEF_Confirmar_Acao_Usuario
        AddHandler Controlador_Movimento.TEF_Tentar_Novamente_Impressao, AddressOf TEF_Tentar_Novamente_Impressao
        AddHandler Controlador_Movimento.TEF_Informar_Status, AddressOf TEF_Informar_Status
        AddHandler Controlador_Movimento.Chama_Tela_Entidade_Beneficiaria, AddressOf Chama_Tela_Entidade_Beneficiaria
    End Sub

    ''' <summary>
    ''' Shows the beneficiary-entity dialog bound to the payment-forms controller. Only pressing OK
    ''' stores the choice; closing the dialog any other way leaves the line unchanged.
    ''' </summary>
    Protected Sub Chama_Tela_Entidade_Beneficiaria()
        Dim UC As New UC_Informa_Beneficente()
        UC.WindowStartupLocation = Windows.WindowStartupLocation.CenterScreen
        AddHandler UC.Pressionou_OK, Sub()
                                         ' Copies the value picked in the dialog's detail into the
                                         ' line's change-beneficiary order. The line is then
                                         ' written, and only after that is the dialog closed.
                                         Me.Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento.Linha.Ordem_Entidade_Beneficiaria_Troco =
                                             Me.Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento.Detalhe_Entidade_Beneficiaria.Valor_Salvar
                                         Me.Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento.Gravar_Linha()
                                         UC.Close()
                                     End Sub
        ' The DataContext is set before ShowDialog, so the dialog's bindings see the payment-forms
        ' controller from the start. ShowDialog blocks until the dialog closes.
        UC.DataContext = Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento
        UC.ShowDialog()
    End Sub

    Protected Overrides Function Instanciar_UC_Prod_Serv_Cabecalho() As UC_Movimento_Layout_Mercado_Cabecalho_Prod_Serv
        ' Passes False as the last argument when building the fiscal product/service header.
        Return New UC_Movimento_Layout_Mercado_Cabecalho_Prod_Serv_Fiscal(Me, Controlador_Movimento_Tela_Saida, Instanciar_Configuracoes_Prod_Serv_Cabecalho, False)
    End Function

    Protected Overrides Function Instanciar_Tela_Inicio(Tela_Pai As Tela_Movimento_Layout_Saida_Mercado, Ordem_Operacao_Inicial As Integer, Ordem_Cli_For_Inicial As Long, Ordem_Vendedor_Inicial As Integer, Ordem_Tabela_Inicial As Integer, Ordem_Vendedor2_Inicial As Integer, Ordem_Comissionado_Inicial As Integer, Cod_Modelo_Nota As String, Cod_Indicador_Presencial As String) As UC_Movimento_Layout_Mercado_Inicial
        ' The seller argument received here is not forwarded. The start screen always gets the
        ' configuration's default first seller instead, while the other initial values pass
        ' through unchanged.
        Return New UC_Movimento_Layout_Mercado_Inicial_Fiscal(Tela_Pai, Ordem_Operacao_Inicial, Ordem_Cli_For_Inicial, Controlador_Movimento.Configuracoes_Movimento.ORDEM_VENDEDOR1_PADRAO, Ordem_Tabela_Inicial, Ordem_Vendedor2_Inicial, Ordem_Comissionado_Inicial, Cod_Modelo_Nota, Cod_Indicador_Presencial)
    End Function

#End Region

#Region " BUSCAR "

    Public Overrides Sub Buscar_Movimento(
                                        Container_Raiz As Grid,
                                        Container_Desabilitar As Grid,
                                        Retorno_Foco As Control,
                                        Controlador As Classe_Movimento,
                                        Exibir_Grade_Prod_Serv As Boolean,
                                        Optional Permite_Salvar_Filtros As Boolean = True)
        ' The generic controller is cast to the fiscal type. Passing any other kind of controller
        ' makes this cast throw before the search screen opens.
        Dim Controlador_Fiscal As Classe_Movimento_Saida_Tela_Saida_Fiscal = DirectCast(Controlador, Classe_Movimento_Saida_Tela_Saida_Fiscal)
        Dim Botoes_Adicionais As UC_Movimento_Busca_Botoes_Adicionais_Fiscal

        ' The title shows "Pré-Vendas - Busca" when the fiscal environment is registration-only.
        ' Otherwise it becomes "DAV / DAV-OS / Pré-Vendas - Busca".
        Dim Titulo As String = "Pré-Vendas - Busca"
        If Not Ambiente.Fiscal.Geral.Instancia.Somente_Cadastro Then
            Titulo = "DAV / DAV-OS / " & Titulo
        End If

        Dim Filtro_Basico As New UC_Movimento_Busca_Filtro_Basico_Saida_Fiscal(Of Classe_Movimento_Saida_Tela_Saida_Fiscal, Tela_Movimento_Saida_Fiscal)
        ' When saving filters is not allowed, the save and clear buttons of the basic filter are
        ' hidden.
        If Not Permite_Salvar_Filtros Then
            Filtro_Basico.B_Gravar.Visibility = Visibility.Collapsed
            Filtro_Basico.B_Limpar.Visibility = Visibility.Collapsed
        End If

        Botoes_Adicionais = New UC_Movimento_Busca_Botoes_Adicionais_Fiscal

        ' The search screen gets two templates, simple and complete, plus the extra buttons and
        ' the header filter. The content grid is passed only when Exibir_Grade_Prod_Serv is True;
        ' otherwise that argument is Nothing.
        Dim Tela_Busca As New Tela_Busca_Simples(Of S9DbContext, S9_Classe_Dados.Movimento, View_Movimento_Pesquisa, Classe_Movimento_Saida_Tela_Saida_Fiscal, Tela_Movimento_Saida_Fiscal)(Titulo,
                                                                                                                                                  {"Busca_Simples_Movimento_Fiscal",
                                                                                                                                                   "Busca_Completa_Movimento_Fiscal"},
                                                                                                                                                  "Estilo_Expander_Busca_Movimento",
                                                                                                                                                  "Estilo_Borda_Externa_Movimento",
                                                                                                                                                  "Nome",
                                                                                                                                                  Filtro_Basico,
                                                                                                                                                  Nothing,
                                                                                                                                                  Nothing,
                                                                                                                                                  False,
                                                                                                                                                  False,
                                                                                                                                                  Nothing,
                                                                                                                                                  "",
                                                                                                                                                  "Últimos Acessados",
                                                                                                                                                  Botoes_Adicionais,
                                                                                                                                                  True,
                                                                                                                                                  Nothing,
                                                                                                                                                  False,
                                                                                                                                                  Versao_Shop.Gestor,
                                                                                                                                                  Controlador,
                                                                                                                                                  New UC_Movimento_Busca_Filtro_Cabecalho_Saida_Fiscal(Of Classe_Movimento_Saida_Tela_Saida_Fiscal, Tela_Movimento_Saida_Fiscal),
                                                                                                                                                  If(Exibir_Grade_Prod_Serv, New UC_Movimento_Busca_Conteudo_Adicional(Of Classe_Movimento_Saida_Tela_Saida_Fiscal, Tela_Movimento_Saida_Fiscal), Nothing),
                                                                                                                                                  "Movimento_Saida_Fiscal")

        ' The extra "alter DAV-OS" button loads the selected movement by its order number into
        ' this screen.
        AddHandler Botoes_Adicionais.Alterar_DAV_OS, Sub(Item_Selecionado As View_Movimento_Pesquisa)
                                                         Me.Selecionar(Item_Selecionado.Ordem)
                                                     End Sub

        ' Loads the chosen pre-sale into a separate cancel controller, along with its payment
        ' forms. It then looks up the fiscal sale operation configured on the pre-sale's
        ' operation, throws when none exists, and refreshes the search list.
        AddHandler Botoes_Adicionais.Cancelar_PV, Sub(Item_Selecionado As View_Movimento_Pesquisa)
                                                      Dim Controlador_Cancelar As New Classe_Movimento_Saida_Tela_Saida_Fiscal_Cancelar_PV
                                                      Dim Controlador_Operacoes_Venda As New Classe_Operacoes
                                                      Controlador_Cancelar.Acha1(Item_Selecionado.Ordem, False, False)
                                                      Controlador_Cancelar.Controlador_Formas_Recebimento_Pagamento.Acha1(Controlador_Cancelar.Linha.Ordem)

                                                      ' The value is nullable. When the operation has no
                                                      ' fiscal operation set, the lookup below matches no
                                                      ' row and the exception is thrown.
                                                      Dim Ordem_Operacao_Fiscal As Integer? = Controlador_Cancelar.Controlador_Operacoes.Linha.Ordem_Operacao_Fiscal

                                                      If Not Controlador_Operacoes_Venda.Acha1(Function(F) F.Ordem = Ordem_Operacao_Fiscal) Then
                                                          Throw New Exception("Operação de venda configurada não foi encontrada.")
                                                      End If

                                                      Tela_Busca.Buscar_Clicou_Lupa()
                                                  End Sub

        ' Switches off operation-type filters so the search excludes these types. In
        ' registration-only mode DAV and DAV-OS are switched off too. Flags not set here keep
        ' whatever value they had before.
        With CType(Controlador_Fiscal, Classe_Movimento_Saida_Tela_Saida).Controlador_Filtros
            If Ambiente.Fiscal.Geral.Instancia.Somente_Cadastro Then
                .Tipo_Operacao_DAV = False
                .Tipo_Operacao_DAV_OS = False
            End If

            .Tipo_Operacao_Venda = False
            .Tipo_Operacao_Transferencia = False
            .Tipo_Operacao_Ajuste_Estoque = False
            .Tipo_Operacao_Gratis = False
            .Tipo_Operacao_Orcamento_Venda = False
            .Tipo_Operacao_Devolucao_Fornecedor = False
            .Tipo_Operacao_Reserva_Mercadorias = False
            .Tipo_Operacao_Venda_Entrega_Futura = False
            .Tipo_Operacao_Pedido_Venda = False
            .Tipo_Operacao_Outros = False
            .Tipo_Operacao_Consignacao = False
            .Tipo_Operacao_Devolucao_Produtos_Consignados = False
            .Tipo_Operacao_Venda_Produtos_Consignados = False
            .Tipo_Operacao_Entrega_VEF = False
        End With

        ' Restricts the client/supplier filter to clients only, turning off every other party type
        ' listed here.
        With CType(Controlador_Fiscal, Classe_Movimento).Controlador_Cli_For.Controlador_Filtro
            .Tipo_Cliente = True
            .Tipo_Comissionado = False
            .Tipo_Fornecedor = False
            .Tipo_Funcionario = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
        End With

        ' The complete template lays results out in a wrap panel. If the list has no source yet,
        ' an editable list is started first, and then the default view is refreshed. Any other
        ' template uses the stack panel, and is left as it is when that resource is missing.
        AddHandler Tela_Busca.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                    If Nome_Template = "Busca_Completa_Movimento_Fiscal" Then
                                                        Tela_Busca.Buscar.Reseta_7_Segundos()
                                                        Dim Template_Conteudo As ItemsPanelTemplate = DirectCast(Tela_Busca.FindResource("ItemsPanel_WrapPanel"), ItemsPanelTemplate)
                                                        If Not Template_Conteudo Is Nothing Then
                                                            Tela_Busca.ListBox_Busca.ItemsPanel = Template_Conteudo
                                                        End If
                                                        If Tela_Busca.ListBox_Busca.ItemsSource Is Nothing Then
                                                            Tela_Busca.Controlador.Inicia_Lista_Editavel()
                                                        End If
                                                        Tela_Busca.Usar_Wrap_Panel = True
                                                        CollectionViewSource.GetDefaultView(Tela_Busca.ListBox_Busca.ItemsSource).Refresh()
                                                    Else
                                                        Dim Template_Conteudo As ItemsPanelTemplate = DirectCast(Tela_Busca.FindResource("ItemsPanel_Stack"), ItemsPanelTemplate)
                                                        If Template_Conteudo Is Nothing Then Exit Sub
                                                        Tela_Busca.ListBox_Busca.ItemsPanel = Template_Conteudo
                                                    End If
                                                End Sub

        ' Runs when the search closes and handles three outcomes: cancel, item import, and loading
        ' a movement for editing.
        AddHandler Tela_Busca.Terminou_Pesquisa, Sub(Cancelado As Boolean, Entidade_Selecionada As View_Movimento_Pesquisa)
                                                     If Cancelado OrElse Entidade_Selecionada Is Nothing Then '! if cancelou
                                                         ' On cancel, a screen still holding a saved sale
                                                         ' (order other than 0) is cleared with Novo. Unsaved
                                                         ' or non-sale movements stay as they are.
                                                         If Controlador.Linha.Ordem <> 0 AndAlso Controlador.Controlador_Operacoes.Linha.Tipo = Ex_Enumeradores.Ler_Codigo(Operacao_Saida.Venda) Then
                                                             Me.Novo()
                                                         End If

                                                         Exit Sub
                                                     End If

                                                     '- Importação Itens
                                                     If Tela_Busca.Controlador.Busca_Importacao_Itens Then
                                                         ' When the import reports no items, the exception
                                                         ' message is shown and Erros stays Nothing, so the
                                                         ' per-item error dialog below does not open.
                                                         Dim Erros As Dictionary(Of Movimento_Item, Exception) = Nothing
                                                         Try
                                                             ' Imports the items of the movement found in the
                                                             ' search into the current controller, using that
                                                             ' movement's client line. The returned dictionary
                                                             ' maps each item that failed to its exception.
                                                             Erros = Controlador_Movimento.Importar_Itens(DirectCast(Tela_Busca.Controlador.Controlador_Itens.Lista, IEnumerable(Of Movimento_Item)), Tela_Busca.Controlador.Controlador_Cli_For.Linha)
                                                         Catch ex As Nenhum_Item_Para_ImportarException
                                                             Exibir_Dialogo("Atenção", ex.Message, Retorno_Foco, False)
                                                         End Try

                                                         If Erros IsNot Nothing AndAlso Erros.Count > 0 Then
                                                             UC_Movimento_Erro_Item_Nao_Importado.Exibir(Erros, Tela_Raiz, Tela_Em_Si, "Itens não importados", Retorno_Foco)
                                                         End If
                                                         '- Edição Nota
                                                     Else

                                                         Try
                                                             ' Before another movement is loaded, a coupon still
                                                             ' open must be cancelled. If the user or permission
                                                             ' check refuses, or cancelling throws, the search
                                                             ' result is dropped and the screen keeps its current
                                                             ' movement.
                                                             If (Not Ambiente.Fiscal.Geral.Instancia.Somente_Cadastro) AndAlso Impressora_Fiscal.Instancia.Cupom_Aberto AndAlso Not Controlador_Fiscal.Cancela_Cupom_Fiscal Then
                                                                 Exit Sub
                                                             End If
                                                         Catch ex As Exception
                                                             Dialogo_Modal.Mostrar("Erro", ex.Message)
                                                             Exit Sub
                                                         End Try

                                                         Selecionar(Entidade_Selecionada.Ordem)
                                                     End If

                                                 End Sub

        ' Opens the search over Container_Raiz and disables Container_Desabilitar while it is
        ' shown. Focus returns to Retorno_Foco afterwards.
        Tela_Busca.Abrir_Selecao(Container_Raiz, Container_Desabilitar, Retorno_Foco, "", New Thickness, Retorno_Foco, False, True, False, False, True)
    End Sub

#End Region

#Region " EVENTOS DA TELA "

    ''' <summary>
    ''' Handles only Ctrl+A, which opens the cash drawer when its button is enabled. In every path
    ''' Handled ends as False, so the key still reaches the focused control and other handlers.
    ''' </summary>
    Private Sub Tela_Saidas_V2_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        e.Handled = True
        Dim Alt As Boolean = CBool(Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Alt)
        Dim Controle As Boolean = CBool(Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control)
        Dim Shift As Boolean = CBool(Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Shift)
        ' With Alt held, WPF reports Key.System and puts the real key in SystemKey. That is why
        ' the real key is read from SystemKey in that case.
        Dim Tecla As Key = If(e.Key = Key.System, e.SystemKey, e.Key)

        ' While the screen content is disabled, for example under a modal overlay, keys are not
        ' processed here.
        If Not Tela_Em_Si.IsEnabled Then
            e.Handled = False
            Exit Sub
        End If

        Select Case Tecla
            Case Key.A
                If Controle AndAlso B_Abrir_Gaveta.IsEnabled Then
                    B_Abrir_Gaveta_MouseUp()
                    e.Handled = False
                Else
                    e.Handled = False
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub

    ''' <summary>
    ''' Closing is allowed when no coupon is open, or when the open coupon was cancelled
    ''' successfully.
    ''' </summary>
    Public Function Pode_Fechar() As Boolean
        Return Cancela_Cupom_Fiscal_Se_Aberto()
    End Function

    ''' <summary>A coupon left open on the printer is cancelled through the controller (its question and permission); False when refused.</summary>
    Protected Overrides Function Cancela_Cupom_Fiscal_Se_Aberto() As Boolean
        ' When no coupon is open, the cancellation is never attempted because OrElse
        ' short-circuits.
        Return Not Impressora_Fiscal.Instancia.Cupom_Aberto OrElse Controlador_Movimento.Cancela_Cupom_Fiscal()
    End Function

    Private Sub Antes_Fechar(sender As Object, e As JaltaRioControls.ControleTelaEventArgs)
        ' Vetoes the header's close whenever Pode_Fechar returns False.
        e.Cancelar = Not Pode_Fechar()
    End Sub

    Protected Overrides Function Confirma_Fechar_Tela() As Boolean
        ' On the production query panel, closing depends only on the fiscal communication check,
        ' and the base confirmation is skipped.
        If Me._Tipo_Tela = Telas_Movimento.Painel_Consulta_Producao Then
            If Not Verifica_Comunicacao_Fiscal() Then Return False
            Return True
        End If

        Return MyBase.Confirma_Fechar_Tela()
    End Function

#Region " TEF "

    ''' <summary>
    ''' Raised by the controller before it cancels a coupon. Continuar is only ever set to False
    ''' here, so when the user agrees and has permission, it keeps the value the caller passed in.
    ''' </summary>
    Public Sub Controlador_Antes_Cancela_Cupom_Fiscal(ByRef Continuar As Boolean)
        Const Titulo As String = "ATENÇÃO"
        Dim Mensagem As String = "O Cupom Fiscal " & Impressora_Fiscal.Instancia.COO() & " será cancelado." & vbCrLf &
                                 "Deseja Continuar?"

        ' "Não" is the default answer, so dismissing the dialog also keeps the coupon.
        If Dialogo_Modal.Mostrar(Titulo, Mensagem, Me.B_Limpar, New String() {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não") = "Não" Then
            Continuar = False

        ElseIf Not Me.Controlador_Movimento.Permissoes_Movimento.VENDAS_PODE_CANCELAR_CUPOM_FISCAL("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para cancelar Cupom Fiscal.") Then
            ' The permission check receives the same text, and the message is also shown here
            ' explicitly before refusing.
            Dialogo_Modal.Mostrar("Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para cancelar Cupom Fiscal.", Me.Retorna_Objeto_Foco_Aba_Atual)
            Continuar = False
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Shows the TEF message as a plain modal notice with no choice for the user.
    ''' </summary>
    Public Sub TEF_Confirmar_Acao_Usuario(Mensagem As String)
        Dialogo_Modal.Mostrar("Atenção", Mensagem)
    End Sub

    Public Sub TEF_Informar_Status(Mensagem As String)
        ' A null, empty or whitespace message hides the auxiliary line of the wait overlay. Any
        ' other text shows the line with that text.
        Me.Espera_Gravacao.Mensagem_Auxilixar.Visibility = If(String.IsNullOrWhiteSpace(Mensagem), Windows.Visibility.Collapsed, Windows.Visibility.Visible)
        Me.Espera_Gravacao.Mensagem_Auxilixar.Text = Mensagem
    End Sub

    Public Sub TEF_Tentar_Novamente_Impressao(ByRef Continuar As Boolean)
        Const Titulo As String = "TEF"
        Dim Mensagem As String = "Houve um erro na impressão do cupom. Tentar novamente?"
        ' Only an explicit "Sim" sets Continuar to True. Any other answer stops the reprint.
        Continuar = Dialogo_Modal.Mostrar(Titulo, Mensagem, , {"Sim", "Não"}) = "Sim"
    End Sub

#End Region

    Public Sub Mostra_Mensagem(Mensagem As String)
        ' BeginInvoke queues the dialog on the UI thread, so this can be called from a worker
        ' thread. It returns before the dialog is shown.
        Me.Dispatcher.BeginInvoke(New UiCallback(Sub()
                                                     Dialogo_Modal.Mostrar("ATENÇÃO", Mensagem)
                                                 End Sub))
    End Sub

#End Region

#Region " GRAVACAO "

    ''' <summary>
    ''' DAV-OS saves first collect DAV data in an overlay dialog, and the base save runs only from
    ''' its Gravou event. Every other operation type saves directly.
    ''' </summary>
    Protected Overrides Sub Realiza_Gravacao()
        Dim operacao_tipo As Operacao_Saida = Ex_Enumeradores.Ler_Item(Of Operacao_Saida, String)(Me.Controlador_Movimento.Linha.Tipo_Operacao)
        If operacao_tipo = Operacao_Saida.Dav_OS Then
            Dim UC_DAV_OS As New UC_Movimento_Dados_DAV_OS(Me.Controlador_Movimento.Controlador_DAV)
            AddHandler UC_DAV_OS.Gravou, Sub()
                                             MyBase.Realiza_Gravacao()
                                         End Sub
            ' When the DAV-OS dialog is cancelled, the wait overlay is hidden and the failure
            ' balloon is shown. _Iniciado_Gravacao is reset so a new save can be started.
            AddHandler UC_DAV_OS.Cancelou, Sub()
                                               Ocultar_Tela(Me.Espera_Gravacao, 300)
                                               Me.Balao_Gravar.Exibir_Falha()
                                               Me._Iniciado_Gravacao = False
                                           End Sub
            Exibir_Tela(UC_DAV_OS, Me.Tela_Raiz, Me.Tela_Em_Si,, 300, , True)
        Else
            MyBase.Realiza_Gravacao()
        End If
    End Sub

    'Tela Movimento Saidas Fiscal - Transformar DAVS JUNTO CUPOM
    Protected Overrides Sub Transforma_Movimento_Em_Venda_Fiscal()
        ' The base conversion always runs first. The fiscal steps below are then skipped in
        ' registration-only mode.
        MyBase.Transforma_Movimento_Em_Venda_Fiscal()

        If Ambiente.Fiscal.Geral.Instancia.Somente_Cadastro Then Exit Sub

        Dim Controlador_Operacao As New Classe_Operacoes
        ' Looks up the fiscal sale operation configured on the current operation. It throws when
        ' that operation is missing, before any client dialog opens.
        If Controlador_Operacao.Acha1(Function(F) F.Ordem = Me.Controlador_Movimento.Controlador_Operacoes.Linha.Ordem_Operacao_Fiscal) = False Then
            Throw New Exception("Operação de venda configurada não foi encontrada.")
        End If

        Dim operacao_tipo As Operacao_Saida = Ex_Enumeradores.Ler_Item(Of Operacao_Saida, String)(Me.Controlador_Movimento.Linha.Tipo_Operacao)

        ' When client data must be checked, a client-data dialog opens first, and the operation is
        ' imported only after it closes. Otherwise the import runs straight away.
        If Verificar_Dados_Cliente() Then
            Dim Campos_Visiveis As ClientDataControl.Campos = ClientDataControl.Campos.Nenhum
            ' DAV and DAV-OS require both document and name. A pre-sale requires the document only
            ' when the branch flag is on and the total exceeds the branch limit; for example, a
            ' limit of 1000 with a total of 1500 selects Documento, while 900 leaves Nenhum.
            Select Case operacao_tipo
                Case Operacao_Saida.Dav, Operacao_Saida.Dav_OS
                    Campos_Visiveis = ClientDataControl.Campos.Documento Or ClientDataControl.Campos.Nome
                Case Operacao_Saida.Pre_Venda
                    If Ambiente.Filial_Atual.Instancia.Nao_Importar_PV_Valor_Maior AndAlso Me.Controlador_Movimento.Linha.Preco_Final_Somado > Ambiente.Filial_Atual.Instancia.Nao_Importar_PV_Valor Then
                        Campos_Visiveis = ClientDataControl.Campos.Documento
                    End If
            End Select

            Dim UC As New ClientDataControl(Me, Campos_Visiveis, Me._Exibir_Endereco_Completo_Dados_Cliente_Balcao)
            AddHandler UC.Fechou_Tela, Sub()
                                           Importar_Operacao(Controlador_Operacao.Linha)
                                       End Sub
            ' The last callback moves focus to the first focusable element of the dialog once it
            ' is shown.
            Exibir_Tela(UC, Me.Tela_Raiz, Me.Tela_Em_Si, , 300, , True, Sub()
                                                                           UC.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                                                                       End Sub)
        Else
            Importar_Operacao(Controlador_Operacao.Linha)
        End If
    End Sub

    ''' <summary>
    ''' Shows a circular wait overlay over the screen content.
    ''' </summary>
    Private Sub Importar_Operacao(Operacao As S9_Classe_Dados.Operacoes)
        Dim Espera As New S9_Funcoes.Espera_Circular

        Exibir_Tela(Espera, Tela_Raiz, Tela_Em_Si)
    End Sub

    Protected Overrides Sub Verifica_Conexao_Base_Dados()
        ' Switches to the offline database only when offline is not already in use, the main
        ' connection fails, and an offline connection string is configured. Once the flag is set,
        ' later calls skip the check.
        If Not Ambiente.Sistema.Instancia.Utilizando_Base_Offline AndAlso Not Controlador_Movimento.Existe_Conexao(Ambiente.Banco_Dados.Conexao_Shop9) AndAlso Not String.IsNullOrEmpty(Ambiente.Banco_Dados.Conexao_Shop9_Offline) Then
            Ambiente.Sistema.Instancia.Utilizando_Base_Offline = True
            Controlador_Movimento.Trocar_Conexao_Controladores(Ambiente.Banco_Dados.Conexao_Shop9_Offline)
        End If
    End Sub
    ''' <summary>
    ''' Left empty, so this screen runs nothing when a save starts.
    ''' </summary>
    Protected Overrides Sub Iniciou_Realiza_Gravacao()
    End Sub
    ''' <summary>
    ''' After the base finishes, a successful DAV or DAV-OS save clears the screen for the next
    ''' movement. Failed saves and other operation types keep the movement on screen.
    ''' </summary>
    Protected Overrides Sub Finalizou_Realiza_Gravacao(Sucesso As Boolean)
        MyBase.Finalizou_Realiza_Gravacao(Sucesso)

        If Sucesso AndAlso (Ex_Enumeradores.Ler_Item(Of Operacao_Saida, String)(Me.Controlador_Movimento.Linha.Tipo_Operacao) = Operacao_Saida.Dav Or Ex_Enumeradores.Ler_Item(Of Operacao_Saida, String)(Me.Controlador_Movimento.Linha.Tipo_Operacao) = Operacao_Saida.Dav_OS) Then
            Me.Novo()
        End If

    End Sub
    ''' <summary>
    ''' Calls the next step of the post-save chain straight away, so this screen shows no shortcut
    ''' screen after saving.
    ''' </summary>
    Protected Overloads Overrides Sub Pos_Gravacao_Exibir_Tela_Atalho(e As Chamadas_Assincronas_Args)
        e.Chamar_Proxima()
    End Sub
    ''' <summary>
    ''' Skips ticket printing after saving by continuing the chain directly.
    ''' </summary>
    Protected Overrides Sub Pos_Gravacao_Impressao_Ticket(e As Chamadas_Assincronas_Args)
        e.Chamar_Proxima()
    End Sub
    ''' <summary>
    ''' Skips the tax-burden notice after saving by continuing the chain directly.
    ''' </summary>
    Protected Overrides Sub Pos_Gravacao_Aviso_Carga_Tributaria(e As Chamadas_Assincronas_Args)
        e.Chamar_Proxima()
    End Sub
    Protected Overrides Sub Confirmou_Recebimento_Pagamento()
        ' A coupon sale is written only once its coupon was paid and closed in the printer.
        If Not Modulo_Movimento_Saida.Fechar_Cupom_Fiscal(Me, Controlador_Movimento) Then Exit Sub
        ' The drawer opens automatically only for a financially effected sale, and only when the
        ' movement configuration enables automatic opening.
        If Me.Controlador_Movimento.Linha.Efetivado_Financeiro AndAlso Ex_Enumeradores.Ler_Item(Of Operacao_Saida, String)(Me.Controlador_Movimento.Linha.Tipo_Operacao) = Operacao_Saida.Venda AndAlso
            DirectCast(Me.Controlador_Movimento, Classe_Movimento_Saida_Tela_Saida).Configuracoes_Movimento.ABRIR_GAVETA_AUTOMATICAMENTE Then
            Impressora_Fiscal.Instancia.Abre_Gaveta()
        End If
        MyBase.Confirmou_Recebimento_Pagamento()
    End Sub

    Protected Function Verifica_Comunicacao_Fiscal() As Boolean
        Try
            ' Only a rejected NF-e or an offline-contingency NFC-e with a coupon still open needs
            ' a cancellation, and the result of that cancellation is returned. Every other state
            ' passes with True.
            If Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Situacao_Linha = Situacao_Linha.NFe_Rejeitada OrElse Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Situacao_Linha = Situacao_Linha.NFCe_Contingencia_Offline Then
                If Impressora_Fiscal.Instancia.Cupom_Aberto Then
                    Return Me.Controlador_Movimento.Cancela_Cupom_Fiscal
                End If
            End If

            Return True
        Catch ex As Exception
            ' Any exception is shown in a dialog and treated as a failed check, so callers do not
            ' proceed.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message)
            Return False
        End Try
    End Function

#End Region

#Region " TROCAR CLIENTE / FORNECEDOR "

    Public Overrides Sub Trocar_Cliente()
        ' While a coupon is open the client cannot be changed. The user is told why, and the base
        ' change is not called.
        If Impressora_Fiscal.Instancia.Cupom_Aberto Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Não é possível trocar o cliente com o cupom fiscal aberto.", , , , , , , Me.Retorna_Objeto_Foco_Aba_Atual)
            Exit Sub
        End If
        MyBase.Trocar_Cliente()
    End Sub

#End Region

#Region " EDITAR CLIENTE "

    Protected Overrides Sub Edita_Cli_For()

        ' Requires the "Cli_For" security right, which may be granted by another user, before any
        ' editing.
        If Not S9_Funcoes.Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Cli_For", 0, Me.Retorna_Objeto_Foco_Aba_Atual, Usuario_Alternativo:=True) Then Exit Sub

        ' A movement already effected in stock or finance cannot have its client edited.
        If Me.Controlador_Movimento.Linha.Efetivado_Estoque = True OrElse Me.Controlador_Movimento.Linha.Efetivado_Financeiro = True Then
            Exibir_Dialogo("Atenção", "Esta " & Controlador_Movimento.Entrada_Saida_Minusculo & " já foi efetivada e não pode ser alterada.")
            Exit Sub
        ElseIf Me.Controlador_Movimento.Controlador_Cli_For.Linha.Cliente_Balcao Then

            Dim Campos_Visiveis As ClientDataControl.Campos = ClientDataControl.Campos.Nenhum
            Dim Operacao_Tipo As Operacao_Saida = Ex_Enumeradores.Ler_Item(Of Operacao_Saida, String)(Me.Controlador_Movimento.Linha.Tipo_Operacao)
            Select Case Operacao_Tipo
                Case Operacao_Saida.Dav, Operacao_Saida.Dav_OS
                    Campos_Visiveis = ClientDataControl.Campos.Documento Or ClientDataControl.Campos.Nome
                Case Operacao_Saida.Pre_Venda
                    If Ambiente.Filial_Atual.Instancia.Nao_Importar_PV_Valor_Maior AndAlso Me.Controlador_Movimento.Linha.Preco_Final_Somado > Ambiente.Filial_Atual.Instancia.Nao_Importar_PV_Valor Then
                        Campos_Visiveis = ClientDataControl.Campos.Documento
                    End If
            End Select

            Dim UC = New ClientDataControl(Me, Campos_Visiveis, Me._Exibir_Endereco_Completo_Dados_Cliente_Balcao)
            Dim Controlador_Tela As Classe_Movimento_Saida_Tela_Saida_Fiscal = Me.Controlador_Movimento
            AddHandler UC.Fechou_Tela, Sub()
                                           Try
                                               ' If client data is still required once the dialog
                                               ' closes, a DAV or DAV-OS, or a pre-sale over the
                                               ' branch limit, cannot continue. The user is told,
                                               ' and the screen is reset with Novo.
                                               If Verificar_Dados_Cliente() Then
                                                   If {Operacao_Saida.Dav, Operacao_Saida.Dav_OS, Operacao_Saida.Pre_Venda}.Contains(Operacao_Tipo) Then
                                                       If Operacao_Tipo = Operacao_Saida.Dav Or Operacao_Tipo = Operacao_Saida.Dav_OS Then
                                                           Dialogo_Modal.Mostrar("Atenção", "Para DAV / DAV-OS é obrigatório informar o CPF/CNPJ e nome do cliente.")
                                                           Me.Novo()
                                                           Exit Sub
                                                       End If

                                                       If Operacao_Tipo = Operacao_Saida.Pre_Venda AndAlso Ambiente.Filial_Atual.Instancia.Nao_Importar_PV_Valor_Maior AndAlso Me.Controlador_Movimento.Linha.Preco_Final_Somado > Ambiente.Filial_Atual.Instancia.Nao_Importar_PV_Valor Then
                                                           Dialogo_Modal.Mostrar("Atenção", "Para Pré-Vendas com valores maiores que R$" & Ambiente.Filial_Atual.Instancia.Nao_Importar_PV_Valor & " é obrigatório informar o CPF/CNPJ do cliente.")
                                                           Me.Novo()
                                                           Exit Sub
                                                       End If

                                                       ' A pre-sale within the limit keeps the movement and
                                                       ' returns focus to product search, the same as when
                                                       ' no check is needed.
                                                       Me._UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ.Focus()
                                                       Exit Sub
                                                   End If
                                               End If

                                               Me._UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ.Focus()
                                           Catch ex As Troca_Operacao_Falhou
                                               Exibir_Dialogo_Operacao(Me._UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ, CType(ex.Lista_Erros, List(Of Classe_Movimento.Erro_Troca_Operacao)))
                                               Me.Novo()
                                           Catch ex As Exception
                                               Dialogo_Modal.Mostrar("Atenção", ex.Message)
                                               Me.Novo()
                                           End Try
                                       End Sub
            Exibir_Tela(UC, Me.Tela_Raiz, Me.Tela_Em_Si)
        Else
            MyBase.Edita_Cli_For() 'Edita o Cliente...
        End If
    End Sub

#End Region

#Region " CONFIGURAÇÕES TELA "

    Public Overrides Sub Chama_Tela_Configuracoes(Container_Raiz As Grid, Container_Desabilitar As Grid)
        ' Without the configuration-screen permission for outgoing sales, a notice is shown and
        ' the screen is not created.
        If Not Classe_Permissoes_Telas_Configuracao.VENDAS_SAIDAS Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para abrir a tela de configurações.", , , , , , , Me.Retorna_Objeto_Foco_Aba_Atual)
            Exit Sub
        End If

        ' The screen is built over the controller's movement configuration, so changes made there
        ' act on that same configuration object.
        Me._Tela_Configuracoes = New Tela_Saidas_Configuracoes_Principal_Fiscal(Me, Me.Controlador_Movimento.Configuracoes_Movimento)

        Exibir_Tela(_Tela_Configuracoes, Container_Raiz, Container_Desabilitar)

    End Sub

#End Region

#Region " ACRESCIMO / DESCONTO "

    Protected Overrides Sub Antes_Calcula_Acrescimo_Desconto()
        ' On the production query panel, adding a surcharge or discount needs a working ECF
        ' connection. Otherwise it throws with the message shown to the user.
        If Me._Tipo_Tela = Telas_Movimento.Painel_Consulta_Producao Then
            If Not Impressora_Fiscal.Instancia.Verifica_Comunicacao Then
                Throw New Exception("Alteração não permitida. ECF sem comunicação.")
            End If
        End If

        MyBase.Antes_Calcula_Acrescimo_Desconto()
    End Sub

#End Region

#Region " CANCELAMENTO "

    Private Sub B_Cancelar_C_F_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Cancelar_C_F.MouseUp
        Try

            ' The screen is cleared only when the cancellation succeeds. Errors are shown in a
            ' dialog and leave the movement as it is.
            If Me.Controlador_Movimento.Cancela_Cupom_Fiscal() Then
                Me.B_Limpar_MouseUp()
            End If
        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message, Me.Retorna_Objeto_Foco_Aba_Atual)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Also called from the Ctrl+A shortcut in the key handler, which checks first that the button
    ''' is enabled.
    ''' </summary>
    Private Sub B_Abrir_Gaveta_MouseUp() Handles B_Abrir_Gaveta.MouseUp
        Impressora_Fiscal.Instancia.Abre_Gaveta()
    End Sub

#End Region

#Region " ENVIAR NFE"

    Protected Overrides Sub Verificar_Permissao_Enviar_NFe()
        ' NF-e can be sent only for a financially effected movement. This check runs before the
        ' base permission checks.
        If Not Me.Controlador_Movimento.Linha.Efetivado_Financeiro Then
            Throw New Exception("O envio de NF-e é permitido apenas para sequências efetivadas.")
        End If

        MyBase.Verificar_Permissao_Enviar_NFe()
    End Sub

#End Region

#Region " CONTROLES TELA "

    ''' <summary>
    ''' Replaces the element's Visibility binding and then assigns Collapsed as a local value.
    ''' </summary>
    Private Sub Tornar_Collapsed(Elemento As FrameworkElement)
        Elemento.SetBinding(VisibilityProperty, DirectCast(Nothing, String))
        Elemento.Visibility = Visibility.Collapsed
    End Sub

    ''' <summary>
    ''' Hides search, print, e-mail, copy and change-operator controls. It is overridable, so
    ''' derived screens can hide a different set.
    ''' </summary>
    Protected Overridable Sub Esconde_Campos_Fiscal()
        Me.B_Buscar.Visibility = Visibility.Collapsed
        Me.Combo_Impressao.Visibility = Visibility.Collapsed
        Me.Combo_Email.Visibility = Visibility.Collapsed
        Me.Combo_Copiar_Saida.Visibility = Visibility.Collapsed
        Me.B_Trocar_Operador.Visibility = Visibility.Collapsed
    End Sub

#End Region

    ''' <summary>
    ''' Changing the operation is refused once the item list has records. Other change types are
    ''' decided by the base.
    ''' </summary>
    Protected Overrides Function Validar_Momento_Troca(Tipo As MovementScreenBase.Tipo_Troca, Retorno_Foco As Control) As Boolean
        If Tipo = MovementScreenBase.Tipo_Troca.Operacao Then
            'View_Movimento_Prod_Serv é vista (vizão) e Linha não é aplicável
            If Controlador_Movimento.Controlador_Itens.Lista_Tem_Registros Then
                Exibir_Dialogo("Atenção", "Não é possível trocar a Operação após o lançamento de itens.", Retorna_Objeto_Foco_Aba_Atual)
                Return False
            End If

            Return True
        End If

        Return MyBase.Validar_Momento_Troca(Tipo, Retorno_Foco)

    End Function

    ''' <summary>
    ''' After the base reset, a consumer note is prepared when manual NF alongside the coupon is
    ''' enabled globally and the new operation is marked for manual fiscal NF.
    ''' </summary>
    Protected Overrides Sub Novo_Base()
        MyBase.Novo_Base()

        If Ambiente.Fiscal.Geral.Instancia.Mostra_NF_Manual_Junto_Cupom AndAlso Me.Controlador_Movimento.Controlador_Operacoes.Linha.NF_Manual_Fiscal Then
            Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Inicializa_Nota_Consumidor()
        End If

    End Sub

End Class
