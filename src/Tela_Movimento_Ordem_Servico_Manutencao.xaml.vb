' A WPF screen for editing one maintenance service order. It finds the order by number or internal
' order, starts a new one, saves, closes, reopens and deletes it, prints its extract or a ticket,
' emails it, records delivery and turns it into a sale. All order state lives in Controlador,
' which Configura takes from the host search screen, so Configura must run before any other
' member. The same call creates _DChecker, which every handler here reads. _DChecker watches
' Grid_Conteudo for unsaved edits and drives B_Gravar. Before anything that would drop the loaded
' order, the handlers ask through _DChecker whether unsaved changes may be discarded. Slow
' controller calls run on worker tasks behind Espera_Circular spinners, and their results are
' brought back to the UI thread through Await or Dispatcher.BeginInvoke.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Funcoes
Imports S9_Funcoes.Seguranca
Imports S9_DirtyChecker
Imports S9_Utilitarios_Dados
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados

''' <summary>
''' Through ITela_Edicao_Local the host drives this screen with Configura, Editar, Novo and
''' Setar_Foco. The remaining members react to buttons, menus, keys and controller events.
''' </summary>
Public Class Tela_Movimento_Ordem_Servico_Manutencao : Inherits UserControl : Implements ITela_Edicao_Local

    ''' <summary>
    ''' Host search screen. Configura copies its Controlador, Novo asks it to show this screen when
    ''' it has no parent, B_Buscar_Click calls Remove_Tela on it, and the sale opened from
    ''' Gerar_Saida is hosted through its Menu_Pai.
    ''' </summary>
    Public Property Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Movimento, Movimento, Classe_Saida_Tela_Ordem_Servico_Manutencao, Tela_Movimento_Ordem_Servico_Manutencao)
    ''' <summary>
    ''' Read only by Busca_Lateral_Preparando_Para_Mover, where True cancels any move in the side
    ''' list. It starts False.
    ''' </summary>
    Private _Editando As Boolean = False

#Region "Declaração de Controles"
    ''' <summary>
    ''' Gravar creates this spinner and _Controlador_Gravacao_Concluida hides it and sets the field
    ''' to Nothing. The field is the hand-off between the two, so a second save started before the
    ''' first completes replaces the reference.
    ''' </summary>
    Private _Espera_Gravar_OS As Espera_Circular
    Private _Espera_Pesquisa As Espera_Circular
    ''' <summary>
    ''' Created at the start of Gerar_Saida and set back to Nothing at its end.
    ''' </summary>
    Private _Espera_Gerar_Saida As Espera_Circular

    ''' <summary>
    ''' Declared WithEvents so that Pesquisa_Concluida reaches
    ''' _Controlador_Extrato_OS_Pesquisa_Concluida. A new instance is built for each extract print.
    ''' </summary>
    Private WithEvents _Controlador_Extrato_OS As Classe_OS_Extrato_Relatorio

    ''' <summary>
    ''' Created and started in Configura on Grid_Conteudo. Its DirtyChanged event sets
    ''' B_Gravar.IsEnabled. Start is called again after each load, new order, successful save and
    ''' delete.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker
    ''' <summary>
    ''' Public view of the checker. It is Nothing until Configura has run, so B_Buscar_Click depends
    ''' on Configura having been called.
    ''' </summary>
    Public ReadOnly Property DChecker As DirtyChecker
        Get
            Return _DChecker
        End Get
    End Property

    ''' <summary>
    ''' WithEvents, so the Lote_Linha_Ocorreu_Erro and Gravacao_Concluida handlers follow whatever
    ''' instance is currently assigned, including the one Configura copies from Tela_Pai.
    ''' </summary>
    Private WithEvents _Controlador As Classe_Saida_Tela_Ordem_Servico_Manutencao
    Public Property Controlador As Classe_Saida_Tela_Ordem_Servico_Manutencao
        Get
            ' Lazily builds a standalone controller if something reads the property before
            ' Configura. Configura then replaces that instance with the host's.
            If _Controlador Is Nothing Then
                _Controlador = New Classe_Saida_Tela_Ordem_Servico_Manutencao
            End If
            Return _Controlador
        End Get
        Set(ByVal value As Classe_Saida_Tela_Ordem_Servico_Manutencao)
            _Controlador = value
        End Set
    End Property

    ''' <summary>
    ''' This and the next four properties return the page hosted by a slider tab as its concrete
    ''' page type. The casts and handlers in this screen reach the tab controls through them.
    ''' </summary>
    Public ReadOnly Property UC_Detalhes As UC_Movimento_Ordem_Servico_Manutencao_Detalhes
        Get
            Return Aba_Detalhes.UserControl
        End Get
    End Property
    Public ReadOnly Property UC_Relatado As UC_Movimento_Ordem_Servico_Manutencao_Relatado
        Get
            Return Aba_Relatado.UserControl
        End Get
    End Property
    Public ReadOnly Property UC_Servicos As UC_Movimento_Ordem_Servico_Manutencao_Servicos
        Get
            Return Aba_Servicos_Utilizar.UserControl
        End Get
    End Property
    Public ReadOnly Property UC_Itens_Utilizados As UC_Movimento_Ordem_Servico_Manutencao_Itens_Utilizados
        Get
            Return Aba_Itens_Utilizados.UserControl
        End Get
    End Property
    Public ReadOnly Property UC_Orcamento_Sinal As UC_Movimento_Ordem_Servico_Manutencao_Orcamento_Sinal
        Get
            Return Aba_Orcamento_Sinal.UserControl
        End Get
    End Property


    Private WithEvents _Tela_Configuracao_Ordem_Servico As Tela_Movimento_Ordem_Servico_Manutencao_Configuracoes
    ''' <summary>
    ''' Read once, when the screen is constructed. The configuration menu entry checks it before
    ''' opening Tela_Movimento_Ordem_Servico_Manutencao_Configuracoes.
    ''' </summary>
    Private _Permite_Abrir_Configuracao As Boolean = Classe_Permissoes_Telas_Configuracao.MANUTENCAO_ORDEM_SERVICO

    ''' <summary>
    ''' Set by Insere_Tela_Informar_Entrega_OS only after its guards pass, and cleared by
    ''' Remove_Tela_Informar_Entrega_OS.
    ''' </summary>
    Private WithEvents _Tela_Informar_Entrega_OS As Tela_Movimento_Ordem_Servico_Manutencao_Informar_Entrega

    ''' <summary>
    ''' Remove_Tela_Informacoes_Cli_For hides this popup and sets the field to Nothing.
    ''' </summary>
    Private WithEvents _Tela_Informacoes_Cli_For As UC_Movimento_Ordem_Servico_Manutencao_Detalhes_Cli_For_Info

    ''' <summary>
    ''' B_Fechar_OS_Click assigns this when closing an order should offer to create a sale. Its
    ''' Dialogo_Concluido handler then runs Gerar_Saida for any answer other than "Não".
    ''' </summary>
    Private WithEvents _Dialogo_Gerar_Saida As Dialogo

    ''' <summary>
    ''' Sequence search popup. Its Concluido and Fechar handlers hide it and drop the reference.
    ''' </summary>
    Private WithEvents _Tela_Pesquisa_OS As Tela_Movimento_Ordem_Servico_Retorna_Sequencia

    ''' <summary>
    ''' Declared with the base type UC_Edita_Cli_For, but Insere_Tela_Informacoes_Cli_For assigns a
    ''' UC_Edita_Cli_For_Movimento.
    ''' </summary>
    Private WithEvents _UC_Edita_Cli_For As UC_Edita_Cli_For

#End Region

#Region "Eventos e Propriedades de Controles"
    ' Outras Propriedades
    Public ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs
        Get
            ' Identifies this screen to the F1 help lookup and to every entry written by
            ' Grava_Log.
            Return Enumerador.Tela_Origem_Logs.MANUTENCAO_ORDEM_SERVICO
        End Get
    End Property
#End Region

#Region "Funções/Sub Rotinas"

    ''' <summary>
    ''' Started from B_Gravar_Valida_Gravacao. On success it only restarts the checker. A general
    ''' failure shows its message and returns focus to B_Gravar. A missing required field shows the
    ''' message and, after the dialog closes, opens the tab holding the field and focuses it.
    ''' </summary>
    Private Async Sub Gravar()
        Dim Erro_Campo As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco = Nothing
        Dim Erro_Geral As Exception = Nothing

        ' A new spinner is built on every save and stored in the field, where the completion
        ' handler finds it.
        _Espera_Gravar_OS = New Espera_Circular

        Modulo_Animacoes.Exibir_Tela(_Espera_Gravar_OS, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        ' Erro_Campo is written inside the worker lambda and read after the Await, which
        ' completes only after the lambda has returned. Campo_Obrigatorio_Branco goes to
        ' Erro_Campo; any other exception from Controlador.Gravar goes to Erro_Geral. The
        ' spinner is not hidden here; _Controlador_Gravacao_Concluida does that.
        Dim resultado = Await Task.Factory.StartNew(Function()
                                                        Dim tudo_certo As Boolean = True

                                                        Try
                                                            Controlador.Gravar()

                                                        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
                                                            Erro_Campo = ex
                                                            tudo_certo = False
                                                        Catch ex As Exception
                                                            Erro_Geral = ex
                                                            tudo_certo = False
                                                        End Try

                                                        Return tudo_certo
                                                    End Function)

        ' After a successful save only the checker is restarted. The enabled state of B_Gravar is
        ' left to _DChecker_DirtyChanged.
        If resultado Then
            _DChecker.Start()
            Exit Sub
        End If

        ' At this point exactly one of the two error variables is set. A general error re-enables
        ' B_Gravar so the user can try again, and the dialog returns focus to it.
        If Erro_Campo Is Nothing Then
            If Erro_Geral IsNot Nothing Then
                B_Gravar.IsEnabled = True
                Exibir_Dialogo("Atenção", Erro_Geral.Message, B_Gravar, False)
            End If
            Exit Sub
        End If

        ' Defaults for a field outside "Detalhe 1" to "Detalhe 8": the message stays as thrown, no
        ' tab is selected, and the after-dialog callback does nothing.
        Dim Slider_Item As JaltaRioSliderItem = Nothing
        Dim Controle_A_Focar As Control = B_Gravar
        Dim mensagem As String = Erro_Campo.Message
        ' Each detail case replaces the generic field name with the label configured for that
        ' detail and stores the message on the field's text box. For example, Nome_Campo "Detalhe
        ' 3" with NOME_DETALHE3 = "Placa" turns every "Detalhe 3" in the message into "Placa".
        Select Case Erro_Campo.Nome_Campo
            Case "Detalhe 1"
                mensagem = mensagem.Replace(Erro_Campo.Nome_Campo, Controlador.Controlador_Configuracao_Geral.NOME_DETALHE1)
                Slider_Item = Aba_Detalhes
                Controle_A_Focar = UC_Detalhes.Detalhe_1_Text
                UC_Detalhes.Detalhe_1_Text.Mensagem_Erro = mensagem
            Case "Detalhe 2"
                mensagem = mensagem.Replace(Erro_Campo.Nome_Campo, Controlador.Controlador_Configuracao_Geral.NOME_DETALHE2)
                Slider_Item = Aba_Detalhes
                Controle_A_Focar = UC_Detalhes.Detalhe_2_Text
                UC_Detalhes.Detalhe_2_Text.Mensagem_Erro = mensagem
            Case "Detalhe 3"
                mensagem = mensagem.Replace(Erro_Campo.Nome_Campo, Controlador.Controlador_Configuracao_Geral.NOME_DETALHE3)
                Slider_Item = Aba_Detalhes
                Controle_A_Focar = UC_Detalhes.Detalhe_3_Text
                UC_Detalhes.Detalhe_3_Text.Mensagem_Erro = mensagem
            Case "Detalhe 4"
                mensagem = mensagem.Replace(Erro_Campo.Nome_Campo, Controlador.Controlador_Configuracao_Geral.NOME_DETALHE4)
                Slider_Item = Aba_Detalhes
                Controle_A_Focar = UC_Detalhes.Detalhe_4_Text
                UC_Detalhes.Detalhe_4_Text.Mensagem_Erro = mensagem
            Case "Detalhe 5"
                mensagem = mensagem.Replace(Erro_Campo.Nome_Campo, Controlador.Controlador_Configuracao_Geral.NOME_DETALHE5)
                Slider_Item = Aba_Detalhes
                Controle_A_Focar = UC_Detalhes.Detalhe_5_Text
                UC_Detalhes.Detalhe_5_Text.Mensagem_Erro = mensagem
            Case "Detalhe 6"
                mensagem = mensagem.Replace(Erro_Campo.Nome_Campo, Controlador.Controlador_Configuracao_Geral.NOME_DETALHE6)
                Slider_Item = Aba_Detalhes
                Controle_A_Focar = UC_Detalhes.Detalhe_6_Text
                UC_Detalhes.Detalhe_6_Text.Mensagem_Erro = mensagem
            Case "Detalhe 7"
                mensagem = mensagem.Replace(Erro_Campo.Nome_Campo, Controlador.Controlador_Configuracao_Geral.NOME_DETALHE7)
                Slider_Item = Aba_Detalhes
                Controle_A_Focar = UC_Detalhes.Detalhe_7_Text
                UC_Detalhes.Detalhe_7_Text.Mensagem_Erro = mensagem
            Case "Detalhe 8"
                mensagem = mensagem.Replace(Erro_Campo.Nome_Campo, Controlador.Controlador_Configuracao_Geral.NOME_DETALHE8)
                Slider_Item = Aba_Detalhes
                Controle_A_Focar = UC_Detalhes.Detalhe_8_Text
                UC_Detalhes.Detalhe_8_Text.Mensagem_Erro = mensagem
        End Select

        ' B_Gravar is re-enabled before the dialog opens so it is usable again once the dialog
        ' closes.
        B_Gravar.IsEnabled = True
        ' The Sub argument runs after the dialog. It switches Slider_Menu to the page holding the
        ' field and moves focus to that field.
        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", mensagem, Nothing, Nothing, False, "",
                       Tamanhos_Dialogo_Modal.Grande, Nothing, Nothing,
                       Sub()
                           If Slider_Item IsNot Nothing Then
                               Slider_Menu.Seleciona_UserControl(Slider_Item.UserControl, Controle_A_Focar)
                           End If
                       End Sub,
                       "", TextAlignment.Center, False, True, False)
    End Sub

    ''' <summary>
    ''' Novo calls this on every new order, so the eight detail search buttons start collapsed.
    ''' </summary>
    Public Sub Esconde_Botoes_Detalhes()
        ' Esconde os botões de pesquisa dos campos Detalhes a Pedido.
        JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(UC_Detalhes.B_Pesquisar_Detalhe1, Visibility.Collapsed)
        JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(UC_Detalhes.B_Pesquisar_Detalhe2, Visibility.Collapsed)
        JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(UC_Detalhes.B_Pesquisar_Detalhe3, Visibility.Collapsed)
        JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(UC_Detalhes.B_Pesquisar_Detalhe4, Visibility.Collapsed)
        JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(UC_Detalhes.B_Pesquisar_Detalhe5, Visibility.Collapsed)
        JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(UC_Detalhes.B_Pesquisar_Detalhe6, Visibility.Collapsed)
        JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(UC_Detalhes.B_Pesquisar_Detalhe7, Visibility.Collapsed)
        JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(UC_Detalhes.B_Pesquisar_Detalhe8, Visibility.Collapsed)
    End Sub

    ''' <summary>
    ''' The controller's sub-tables are located first, so the editor built next receives a
    ''' controller that already has them. The size is set after the editor is shown.
    ''' </summary>
    Public Sub Insere_Tela_Informacoes_Cli_For()
        Controlador.Controlador_Cli_For.Localiza_Sub_Tabelas()

        _UC_Edita_Cli_For = New UC_Edita_Cli_For_Movimento(Tela_Raiz, Tela_Em_Si, 0, Controlador.Controlador_Cli_For,
                                                           Ambiente.Estilo_Borda_Fundo_Modulos.Janela, False)

        Modulo_Animacoes.Exibir_Tela(_UC_Edita_Cli_For, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        _UC_Edita_Cli_For.Width = 800
        _UC_Edita_Cli_For.Height = 470
    End Sub

    ''' <summary>
    ''' Delivery can be recorded only once, and only on a closed order. For example, an open order
    ''' gets the "precisa ser fechada" message with focus returned to B_Fechar_OS. A closed order
    ''' with Entregue_Data set gets the "já foi fornecida" message instead.
    ''' </summary>
    Public Sub Insere_Tela_Informar_Entrega_OS()
        If Not Controlador.Controlador_Movimento_Ordem_Servico.Linha.Fechada Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "A Ordem de Serviço precisa ser fechada para ser entregue.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, B_Fechar_OS, Nothing, "", TextAlignment.Center, False, True, False)
        ElseIf Controlador.Controlador_Movimento_Ordem_Servico.Linha.Entregue_Data.HasValue Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "A informação de entrega já foi fornecida.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, B_Novo, Nothing, "", TextAlignment.Center, False, True, False)
        Else
            _Tela_Informar_Entrega_OS = New Tela_Movimento_Ordem_Servico_Manutencao_Informar_Entrega
            ' Gives the popup a reference back to this screen before it is displayed.
            _Tela_Informar_Entrega_OS.Tela_Pai = Me
            Modulo_Animacoes.Exibir_Tela(_Tela_Informar_Entrega_OS, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
        End If
    End Sub

    ' Configura Tela
    Public Sub Configura(ByVal Tela_Pai As Tela_Busca_Simples) Implements ITela_Edicao_Local.Configura
        ' Copying the host's controller means the search screen and this editor work on the same
        ' order state.
        Me.Tela_Pai = Tela_Pai
        Me.Controlador = Me.Tela_Pai.Controlador

        ' The checker is configured and started before the tab pages are wired, and DataContext is
        ' assigned last, after Controlador has been replaced.
        _DChecker = New DirtyChecker
        _DChecker.Verificar_ItemsSourceChanged = False
        _DChecker.Container = Me.Grid_Conteudo
        _DChecker.Start()

        ' Plugando as telas pai de cada aba.
        CType(Aba_Detalhes.UserControl, UC_Movimento_Ordem_Servico_Manutencao_Detalhes).Tela_Pai = Me
        CType(Aba_Itens_Utilizados.UserControl, UC_Movimento_Ordem_Servico_Manutencao_Itens_Utilizados).Tela_Pai = Me
        CType(Aba_Orcamento_Sinal.UserControl, UC_Movimento_Ordem_Servico_Manutencao_Orcamento_Sinal).Tela_Pai = Me
        CType(Aba_Relatado.UserControl, UC_Movimento_Ordem_Servico_Manutencao_Relatado).Tela_Pai = Me
        CType(Aba_Servicos_Utilizar.UserControl, UC_Movimento_Ordem_Servico_Manutencao_Servicos).Tela_Pai = Me

        ' Binding the whole screen to Controlador is why Controlador must be the host's instance
        ' before this line runs.
        Me.DataContext = Controlador
    End Sub

    ' Editar
    Public Async Sub Editar(ByVal Valor_Localizar As Object, Optional Volta_Primeira_Aba As Boolean = True, Optional Procura_Codigo As Object = 0, Optional Usar_Ordem As Boolean = False) Implements ITela_Edicao_Local.Editar
        Dim Erro As Exception = Nothing
        Dim Checkout_Bloqueado As Boolean = False

        ' The lookup runs on a worker task. Anything that touches controls from inside it goes
        ' through Dispatcher.BeginInvoke.
        Dim Achou = Await Task.Factory.StartNew(Of Boolean)(Function()
                                                                Dim resultado As Boolean = False
                                                                Try
                                                                    If Not Usar_Ordem Then
                                                                        resultado = Controlador.Acha1_Numero(CInt(Valor_Localizar))
                                                                    Else
                                                                        resultado = Controlador.Acha1(CInt(Valor_Localizar), Nothing, True)
                                                                    End If
                                                                Catch ex As S9_Excecao.Excecoes.Movimento.Movimento_Checkout_Funcionario_Repetido_Exception
                                                                    resultado = True
                                                                    Me.Controlador.Controlador_Checkout.Libera_Movimento = False
                                                                    Erro = ex
                                                                Catch ex As S9_Excecao.Excecoes.Movimento.Movimento_Checkout_Exception
                                                                    resultado = True
                                                                    Checkout_Bloqueado = True
                                                                Catch ex As Exception
                                                                    Erro = ex
                                                                End Try

                                                                ' The not-found reply is posted to the UI thread.
                                                                ' Searching by Ordem gives "A ordem de serviço não
                                                                ' foi encontrada." Searching by number 42 gives "A
                                                                ' ordem de serviço 42 não foi encontrada."
                                                                ' B_Buscar_Click then runs its unsaved-changes check
                                                                ' and hands back to the search screen.
                                                                If Not resultado Then
                                                                    Me.Dispatcher.BeginInvoke(Sub()
                                                                                                  Dim mensagem As String = "A ordem de serviço{0}não foi encontrada."
                                                                                                  If Usar_Ordem Then
                                                                                                      mensagem = String.Format(mensagem, " ")
                                                                                                  Else
                                                                                                      mensagem = String.Format(mensagem, " " & Valor_Localizar.ToString & " ")
                                                                                                  End If
                                                                                                  Dialogo_Modal.Mostrar("Atenção", mensagem, Me.B_Novo, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Grande)

                                                                                                  B_Pesquisar_OS_Sequencia.Focus()
                                                                                                  B_Buscar_Click()
                                                                                              End Sub)
                                                                End If

                                                                Return resultado
                                                            End Function)

        ' When nothing was found, the tab, ribbon and checker are left untouched.
        If Not Achou Then Exit Sub

        ' Only the repeated-employee checkout case reaches this line with Erro set.
        If Erro IsNot Nothing Then
            Exibir_Dialogo("Atenção", Erro.Message)
        End If

        If Checkout_Bloqueado Then
            Inicia_Rotina_Checkout_Movimento()
        End If

        ' The side list passes False here so the user stays on the current tab when moving between
        ' orders.
        If Volta_Primeira_Aba Then Slider_Menu.SelectedIndex = 0
        ' Still on the items tab, the next part takes the order's parts price table (reading the order gave the services one).
        If Aba_Itens_Utilizados.IsSelected Then Inicializa_Linha_Item(Controlador.Ordem_Tabela_Preco_Produto)
        ' The "Ordem Fechada" ribbon is lowered for a closed order and raised for an open one.
        Animar_Aba_Fechada(Controlador.Controlador_Movimento_Ordem_Servico.Linha.Fechada)
        ' The checker restarts only after the order and the item row are in place.
        _DChecker.Start()

        ' Focus is set after pending dispatcher work. Because the value searched for is above
        ' zero, focus goes to Detalhe_1_Text or B_Buscar.
        Me.Dispatcher.BeginInvoke(Sub() Setar_Foco(Valor_Localizar, False))
    End Sub

    ''' <summary>
    ''' Ordem_Funcionario_Checkout identifies who holds the order. The condition compares it with
    ''' the current user's Ordem. In both branches the loaded order is replaced by a new row: at
    ''' once in the first, and when the queue screen closes in the second.
    ''' </summary>
    Public Sub Inicia_Rotina_Checkout_Movimento()
        If Controlador.Linha.Ordem_Funcionario_Checkout = Ambiente.Usuario_Atual.Instancia.Ordem Then
            ' se o movimento está em checkout na mesma sessão, ele não abre o movimento, ele já esta aberto!!!!
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Esta Ordem de Serviço está em uso em outro computador.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
            ' Release is switched off before Nova_Linha clears the loaded order.
            Me.Controlador.Controlador_Checkout.Libera_Movimento = False
            Me.Controlador.Nova_Linha()
        Else
            Dim Tela_Checkout As New Tela_Fila_De_Funcionarios(Controlador)
            Modulo_Animacoes.Exibir_Tela(Tela_Checkout, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

            ' The handler is added after the queue screen is shown. Nova_Linha runs once
            ' Fechou_Tela is raised.
            AddHandler Tela_Checkout.Fechou_Tela, Sub() Controlador.Nova_Linha()
        End If
    End Sub

    ' Novo
    Public Function Novo(Optional ByVal Verificar_DChecker As Boolean = False, Optional ByVal Novo_Codigo As Object = 0, Optional ByVal Ignorar_Foco As Boolean = False) As Boolean Implements ITela_Edicao_Local.Novo
        ' When the screen has no parent, it is not displayed yet, so the host is asked to show it
        ' first.
        If Me.Parent Is Nothing Then Tela_Pai.Exibe_Tela_Edicao()

        ' Verifica se tem alteração nos dados e pergunta se quer cancelar as alterações.
        If Not Controlador.Controlador_Movimento_Ordem_Servico.Linha.Fechada Then
            If Verificar_DChecker AndAlso Not _DChecker.Confirma_Cancelar_Alteracoes(
                B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then

                Return False
            End If
        End If

        Esconde_Botoes_Detalhes()

        ' Clearing happens only after the question is answered, so a refusal never loses the
        ' loaded order.
        Controlador.Nova_Linha()

        ' The side list is cleared along with the order it was showing.
        Busca_Lateral.Limpar(True)
        ' Both status ribbons are raised because a new order is neither closed nor imported.
        Animar_Aba_Fechada(False)
        Animar_Aba_Importada(False)

        ' UpdateTarget re-reads the client text from its binding source right after the new row is
        ' created.
        Block_Cliente.GetBindingExpression(TextBlock.TextProperty).UpdateTarget()

        _DChecker.Start()

        ' Volta para a primeira aba e coloca o foco.
        Slider_Menu.SelectedIndex = 0
        ' With the default Novo_Codigo of 0, focus goes to the sequence search button.
        Setar_Foco(Novo_Codigo, False)

        Return True
    End Function

    ''' <summary>
    ''' AndAlso keeps the late-bound "&gt; 0" from running on non-numeric input. For example, 12 or
    ''' "12" focuses Detalhe_1_Text on Corporate and B_Buscar otherwise. A value of 0, Nothing or
    ''' "abc" focuses B_Pesquisar_OS_Sequencia.
    ''' </summary>
    Public Sub Setar_Foco(Optional ByVal Valor_Localizar As Object = 0, Optional Ignorar_Foco As Boolean = False) Implements ITela_Edicao_Local.Setar_Foco
        If IsNumeric(Valor_Localizar) AndAlso (Valor_Localizar > 0) Then
            If Ambiente.Seguranca.Habilita_Corporate Then
                Me.UC_Detalhes.Detalhe_1_Text.Focus()
            Else
                B_Buscar.Focus()
            End If
        Else
            B_Pesquisar_OS_Sequencia.Focus()
        End If
    End Sub

    ''' <summary>
    ''' The callback returns focus to the button that opened the information popup. The field is
    ''' cleared right after the hide is requested.
    ''' </summary>
    Public Sub Remove_Tela_Informacoes_Cli_For()
        Modulo_Animacoes.Ocultar_Tela(_Tela_Informacoes_Cli_For, 300, 0, True,
                                      Sub()
                                          B_Informacoes_Cli_For.Focus()
                                      End Sub, False, Nothing)
        _Tela_Informacoes_Cli_For = Nothing
    End Sub

    ''' <summary>
    ''' After the configuration popup closes, a property-changed notice is sent for
    ''' Tabelas_Preco_Disponiveis_Produto so bindings to it read it again.
    ''' </summary>
    Public Sub Remove_Tela_Configuracoes_Ordem_Servico()
        Modulo_Animacoes.Ocultar_Tela(_Tela_Configuracao_Ordem_Servico, 300, 0, True, Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), False, Nothing)
        Controlador.Envia_Propriedade_Alterada("Tabelas_Preco_Disponiveis_Produto")
        _Tela_Configuracao_Ordem_Servico = Nothing
    End Sub

    ''' <summary>
    ''' Focus goes back to B_Informar_Entrega on the budget page that started the delivery entry.
    ''' </summary>
    Public Sub Remove_Tela_Informar_Entrega_OS()
        Modulo_Animacoes.Ocultar_Tela(_Tela_Informar_Entrega_OS, 300, 0, True,
                                      Sub()
                                          Me.UC_Orcamento_Sinal.B_Informar_Entrega.Focus()
                                      End Sub, False, Nothing)
        _Tela_Informar_Entrega_OS = Nothing
    End Sub

    ''' <summary>
    ''' Editar, Novo, B_Fechar_OS_Click and B_Reabrir_OS_Click call this with the closed state they
    ''' leave behind.
    ''' </summary>
    Public Sub Animar_Aba_Fechada(ByVal Desce As Boolean)
        ' Usa a animação pra descer/subir o texto 'Ordem Fechada'
        Dim Storyboard As Storyboard = Nothing
        If Desce Then
            Storyboard = FindResource("Desce_Fechada")
        Else
            Storyboard = FindResource("Sobe_Fechada")
        End If

        If Storyboard Is Nothing Then Exit Sub
        Storyboard.Begin()
    End Sub

    ''' <summary>
    ''' In this screen only Novo calls this, with False, raising the "Importada" ribbon.
    ''' </summary>
    Public Sub Animar_Aba_Importada(ByVal Desce As Boolean)
        ' Usa a animação pra descer/subir o texto 'Importada' 
        Dim Storyboard As Storyboard = Nothing
        If Desce Then
            Storyboard = FindResource("Desce_Importada")
        Else
            Storyboard = FindResource("Sobe_Importada")
        End If

        If Storyboard Is Nothing Then Exit Sub
        Storyboard.Begin()
    End Sub

    ''' <summary>
    ''' The argument selects the price table. The items tab passes Ordem_Tabela_Preco_Produto and
    ''' the services tab passes Ordem_Tabela_Preco_Servico. The fields written after
    ''' Inicializa_Padroes_Linha override any value it gave them. That leaves a blank line with 2
    ''' decimal places for price and 0 for quantity.
    ''' </summary>
    Public Sub Inicializa_Linha_Item(Ordem_Tabela_Utilizar As Integer)
        ' Cria um novo item.
        Controlador.Controlador_Itens.Nova_Linha()

        'Inicializa buscas secundarias da classe efetiva  e customizadas
        Controlador.Controlador_Itens.Inicializa_Padroes_Linha(Ordem_Tabela_Utilizar)

        ' Define valores iniciais do item
        Controlador.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Prod_Serv = 0
        Controlador.Controlador_Itens.Linha.Linha_Banco_Dados.Codigo = String.Empty
        Controlador.Controlador_Itens.Linha.Linha_Banco_Dados.Nome = String.Empty
        Controlador.Controlador_Itens.Linha.Linha_Banco_Dados.Preco_Fracionado_Casas_Decimais = 2
        Controlador.Controlador_Itens.Linha.Linha_Banco_Dados.Qtde_Fracionada_Casas_Decimais = 0
    End Sub

#End Region

#Region "Eventos Controles"

    ''' <summary>
    ''' These four helpers run only from Slider_Menu_SelectionChanged. Showing an icon makes it
    ''' visible, then fades it to opacity 1. Hiding starts a fade to 0 and collapses the icon
    ''' straight away.
    ''' </summary>
    Private Sub Coloca_PostIt_Data_Alteracao()
        Me.Icone_Data_Alteracao.Visibility = Visibility.Visible
        JaltaRio_Funcoes.Opacidade.Animar_Opacidade(Me.Icone_Data_Alteracao, -1, 1, 100, 500, Nothing, True)
    End Sub

    Private Sub Retira_PostIt_Data_Alteracao()
        JaltaRio_Funcoes.Opacidade.Animar_Opacidade(Me.Icone_Data_Alteracao, -1, 0, 100, 0, Nothing, True)
        Me.Icone_Data_Alteracao.Visibility = Visibility.Collapsed
    End Sub

    Private Sub Coloca_PostIt_Data_Abertura()
        Me.Icone_Data_Abertura.Visibility = Visibility.Visible
        JaltaRio_Funcoes.Opacidade.Animar_Opacidade(Me.Icone_Data_Abertura, -1, 1, 100, 500, Nothing, True)
    End Sub

    Private Sub Retira_PostIt_Data_Abertura()
        JaltaRio_Funcoes.Opacidade.Animar_Opacidade(Me.Icone_Data_Abertura, -1, 0, 100, 0, Nothing, True)
        Me.Icone_Data_Abertura.Visibility = Visibility.Collapsed
    End Sub

    ' Busca_Lateral
    Private Sub Busca_Lateral_Preparando_Para_Mover(sender As Object, ByRef e As Preparando_Para_MoverEventArgs) Handles Busca_Lateral.Preparando_Para_Mover
        If Not Busca_Lateral.IsEnabled OrElse _Editando Then
            e.Cancelar_Mover = True
        Else
            e.Cancelar_Mover = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)
            If Not e.Cancelar_Mover Then _DChecker.Pausado = True
        End If
    End Sub
    ''' <summary>
    ''' Moving to another order loads it by its internal Ordem and keeps the current tab. Selecting
    ''' the order already loaded does nothing.
    ''' </summary>
    Private Sub Busca_Lateral_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Busca_Lateral.SelectionChanged
        ' Verifica se tem linha selecionada e se o usuario está clicando na mesma linha
        If Busca_Lateral.SelectedIndex = -1 Then Exit Sub
        ' Pergunta ao usuário se ele quer abandonar as alterações atuais
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub
        If Controlador.Controlador_Movimento_Ordem_Servico.Linha.Ordem = CType(Busca_Lateral.SelectedItem, Movimento_Ordem_Servico_Detalhe).Ordem Then
            Exit Sub
        End If

        Editar(CType(Busca_Lateral.SelectedItem, Movimento_Ordem_Servico_Detalhe).Ordem, False, 0, True)
    End Sub

    ''' <summary>
    ''' An extract needs a saved order with no pending edits. Ordem 0 means the order has not been
    ''' saved yet. The search started here replies through Pesquisa_Concluida.
    ''' </summary>
    Private Sub B_Imprimir_Extrato_MouseUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles B_Imprimir_Extrato.MouseUp
        If Controlador.Linha.Ordem = 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "É necessário gravar uma OS antes.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        ElseIf _DChecker.IsDirty Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Existem alterações não gravadas. Grave antes de imprimir.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        _Controlador_Extrato_OS = New Classe_OS_Extrato_Relatorio(Controlador.Controlador_Movimento_Ordem_Servico.Linha.Ordem,
                                                                  Controlador.Controlador_Configuracao_Geral)
        _Controlador_Extrato_OS.Pesquisar_Ordem_Servico(False)
    End Sub

    ''' <summary>
    ''' Shared helper for warning dialogs. When no Retorno_Foco is given, focus moves to the next
    ''' element after the dialog instead.
    ''' </summary>
    Public Sub Exibir_Dialogo(Titulo As String, Mensagem As String, Optional Retorno_Foco As UIElement = Nothing, Optional Dialogo_Erro As Boolean = False)

        Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, Titulo, Mensagem, Nothing, Nothing,
                       False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Retorno_Foco,
                       Sub()
                           If Retorno_Foco Is Nothing Then
                               Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                           End If
                       End Sub,
                       "", TextAlignment.Center, Dialogo_Erro, True, False)

    End Sub

#End Region
    ''' <summary>
    ''' Controller errors from the item line land here. A missing "Lote" or "Quantidade" marks that
    ''' header field and returns focus to it. Any other exception type is shown with focus on Lote.
    ''' </summary>
    Private Sub _Controlador_Lote_Linha_Ocorreu_Erro(ex As Exception) Handles _Controlador.Lote_Linha_Ocorreu_Erro
        If TypeOf ex Is S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco Then
            Dim campo As String = CType(ex, S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco).Nome_Campo
            If campo = "Lote" Then
                Me.UC_Itens_Utilizados.UC_Prod_Serv_Cabecalho.Lote.Mensagem_Erro = ex.Message
                Exibir_Dialogo("Atenção", ex.Message, Me.UC_Itens_Utilizados.UC_Prod_Serv_Cabecalho.Lote, False)
            ElseIf campo = "Quantidade" Then
                ' Mensagem_Erro is reached through JaltaRioTextBox, so the cast throws if Qtde
                ' is any other control.
                CType(Me.UC_Itens_Utilizados.UC_Prod_Serv_Cabecalho.Qtde, JaltaRioTextBox).Mensagem_Erro = ex.Message
                Exibir_Dialogo("Atenção", ex.Message, Me.UC_Itens_Utilizados.UC_Prod_Serv_Cabecalho.Qtde, False)
            End If
        Else
            Exibir_Dialogo("Atenção", ex.Message, Me.UC_Itens_Utilizados.UC_Prod_Serv_Cabecalho.Lote, False)
        End If
    End Sub

    ''' <summary>
    ''' Handled is set before anything else. A search error only shows its message and the report is
    ''' not opened.
    ''' </summary>
    Private Sub _Controlador_Extrato_OS_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles _Controlador_Extrato_OS.Pesquisa_Concluida
        ' Se tiver exceção mostra a mensagem e aborta o processo.
        e.Handled = True

        If e.Exception IsNot Nothing Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Nothing,
                           Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)),
                           "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' The Async Sub given to Exibir_Tela does the rest. A worker task posts Abrir_Relatorio
        ' back to the dispatcher, because the report works with UI objects. The spinner is hidden
        ' after that task finishes.
        Dim Espera As New Espera_Circular
        Modulo_Animacoes.Exibir_Tela(Espera, Tela_Raiz, Tela_Em_Si, False, 100, 0, True,
            Async Sub()
                Await Task.Factory.StartNew(Sub()
                                                Dim Logotipo_Grande As String = ""
                                                Logotipo_Grande = Ambiente.Filial_Atual.Instancia.Logotipo_Pequena
                                                ' efetua a impressão do relatório.
                                                Me.Dispatcher.BeginInvoke(Sub()
                                                                              Try
                                                                                  _Controlador_Extrato_OS.Abrir_Relatorio()
                                                                              Catch ex As Exception
                                                                                  Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "",
                                                                                                 Tamanhos_Dialogo_Modal.Grande, Nothing, B_Gravar, Nothing, "", TextAlignment.Center, False, True, False)
                                                                              End Try
                                                                          End Sub)
                                            End Sub)
                Modulo_Animacoes.Ocultar_Tela(Espera, 300, 0, True, Nothing, False, Nothing)
            End Sub, Nothing, True, Nothing)

    End Sub

    ''' <summary>
    ''' A click on the sequence label moves focus to the display block, and the click itself goes no
    ''' further.
    ''' </summary>
    Private Sub TextBlock_Seq_Geral_PreviewMouseDown(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles TextBlock_Seq_Geral.PreviewMouseDown
        Me.TextBlockExibicao_Sequencia.Focus()
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Swallowing the mouse-down keeps clicks from reaching the sequence box, so the box is entered
    ''' by keyboard focus.
    ''' </summary>
    Private Sub TextBox_Sequencia_Preview_MouseDown(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles TextBox_Sequencia.PreviewMouseDown
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Leaving the box loads the typed number unless the box is empty or shows the number already
    ''' loaded. For example, with number 120 loaded, "120" does nothing and "121" calls Editar with
    ''' Volta_Primeira_Aba True.
    ''' </summary>
    Private Sub TextBox_Sequencia_LostFocus(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles TextBox_Sequencia.LostFocus

        If Not String.IsNullOrEmpty(Me.TextBox_Sequencia.Text) Then

            Dim Numero_Digitado As Integer
            If Integer.TryParse(Me.TextBox_Sequencia.Text, Numero_Digitado) AndAlso
                Numero_Digitado = Controlador.Controlador_Movimento_Ordem_Servico.Linha.Numero Then
                Exit Sub
            End If

            Editar(Me.TextBox_Sequencia.Text, True, 0, False)

        End If
    End Sub

    Private Sub TextBox_Sequencia_PreviewTextInput(ByVal sender As System.Object, ByVal e As TextCompositionEventArgs) Handles TextBox_Sequencia.PreviewTextInput
        ' A key that Verifica_Tecla_Integer turns into "" is blocked, so only characters it
        ' accepts reach the box.
        If Funcoes.Verifica_Tecla_Integer(CChar(e.Text), False) = "" Then e.Handled = True
    End Sub

    Private Sub TextBox_Sequencia_KeyDown(ByVal sender As System.Object, ByVal e As KeyEventArgs) Handles TextBox_Sequencia.KeyDown
        If e.Key = Key.Enter OrElse e.Key = Key.Return Then
            e.Handled = True
            ' Enter moves focus onward, and that raises TextBox_Sequencia_LostFocus, which
            ' performs the lookup.
            Me.TextBox_Sequencia.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
        ElseIf e.Key = Key.Escape Then
            e.Handled = True
            ' Volta o texto original.
            Me.TextBox_Sequencia.Undo()
        End If
    End Sub

#Region "Controle de Tela"
    ''' <summary>
    ''' The checkout is released only when the close goes ahead. For a closed order the close is
    ''' never cancelled here. If Controlador_Checkout is Nothing, the close continues without a
    ''' release.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_Antes_Fechar(ByVal sender As Object, ByVal e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        ' Avisa do cancelamento das modificações apenas se a os estiver aberta
        If Not Controlador.Controlador_Movimento_Ordem_Servico.Linha.Fechada Then
            e.Cancelar = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)
        End If
        If Not e.Cancelar Then
            If Controlador.Controlador_Checkout Is Nothing Then Exit Sub
            Controlador.Controlador_Checkout.Fechou_Movimento(Controlador.Linha.Ordem)
        End If
    End Sub
    ''' <summary>
    ''' The maximize/restore button is shown before the screen docks and hidden before it undocks.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_Antes_Acoplar(ByVal sender As Object, ByVal e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Acoplar
        Botoes_Controle_Tela.Mostra_Maximizar_Restaurar = True
    End Sub

    Private Sub Botoes_Controle_Tela_Antes_Desacoplar(ByVal sender As Object, ByVal e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Desacoplar
        Botoes_Controle_Tela.Mostra_Maximizar_Restaurar = False
    End Sub
#End Region

    ''' <summary>
    ''' The popup returns a visible number, so the lookup uses Usar_Ordem False. The popup is hidden
    ''' afterwards and focus goes to the details tab.
    ''' </summary>
    Private Sub _Tela_Pesquisa_OS_Concluido(ByVal Sequencia As Integer) Handles _Tela_Pesquisa_OS.Concluido
        Editar(Sequencia, True, 0, False)
        Modulo_Animacoes.Ocultar_Tela(_Tela_Pesquisa_OS, 300, 0, True,
                                      Sub()
                                          Me.Aba_Detalhes.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                                      End Sub, False, Nothing)
        _Tela_Pesquisa_OS = Nothing
    End Sub

    Private Sub _Tela_Pesquisa_OS_Fechar() Handles _Tela_Pesquisa_OS.Fechar
        Modulo_Animacoes.Ocultar_Tela(_Tela_Pesquisa_OS, 300, 0, True,
                                     Sub()
                                         Me.Aba_Detalhes.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                                     End Sub, False, Nothing)
        _Tela_Pesquisa_OS = Nothing
    End Sub


    ''' <summary>
    ''' The search popup is shown on the host's Tela_Raiz and Tela_Em_Si rather than this screen's.
    ''' </summary>
    Private Sub B_Pesquisar_OS_Sequencia_Click(sender As Object, e As RoutedEventArgs) Handles B_Pesquisar_OS_Sequencia.Click
        _Tela_Pesquisa_OS = New Tela_Movimento_Ordem_Servico_Retorna_Sequencia
        Modulo_Animacoes.Exibir_Tela(_Tela_Pesquisa_OS, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    Private Sub B_Informacoes_Cli_For_Click(sender As Object, e As RoutedEventArgs) Handles B_Informacoes_Cli_For.Click
        Insere_Tela_Informacoes_Cli_For()
    End Sub
    Private Sub _Dialogo_Gerar_Saida_Dialogo_Concluido(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs) Handles _Dialogo_Gerar_Saida.Dialogo_Concluido
        ' Only "Não" stops the sale. Any other button generates it.
        If Dialogo.Botao_Selecionado = "Não" Then Exit Sub
        Gerar_Saida()
    End Sub

    ''' <summary>
    ''' The sale is generated on a worker task. Every reply to the user is shown from the callback
    ''' passed to Ocultar_Tela. The field is cleared as soon as the hide has been requested.
    ''' </summary>
    Private Async Sub Gerar_Saida()
        Dim Retorno As Classe_Saida_Tela_Ordem_Servico_Manutencao.Retorno_Gerar_Saida_Atraves_Ordem_Servico = Nothing
        Dim Erro As Exception = Nothing

        _Espera_Gerar_Saida = New Espera_Circular
        Modulo_Animacoes.Exibir_Tela(_Espera_Gerar_Saida, Tela_Raiz, Tela_Em_Si, False, 300, 0, True, Nothing, Nothing, True, Nothing)

        Await Task.Factory.StartNew(Sub()
                                        Try
                                            Retorno = Controlador.Gerar_Saida_Atraves_Ordem_Servico()
                                        Catch ex As Exception
                                            Erro = ex
                                        End Try
                                    End Sub)

        If Erro IsNot Nothing Then
            Modulo_Animacoes.Ocultar_Tela(_Espera_Gerar_Saida, 300, 0, True,
                                          Sub()
                                              Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Erro.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
                                          End Sub, False, Nothing)
        Else
            Modulo_Animacoes.Ocultar_Tela(_Espera_Gerar_Saida, 300, 0, True,
                                          Sub()
                                              ' If any items were left out of the sale, the user
                                              ' gets the list of them and focus returns to
                                              ' B_Reabrir_OS. The offer to open the sale is then
                                              ' not shown.
                                              If Retorno.Itens_Nao_Adicionados IsNot Nothing AndAlso Retorno.Itens_Nao_Adicionados.Count > 0 Then
                                                  UC_Movimento_Erro_Item_Nao_Importado.Exibir(Retorno.Itens_Nao_Adicionados, Tela_Raiz, Tela_Em_Si, "Itens não importados", B_Reabrir_OS)
                                              Else
                                                  ' The message shows the sale's Sequencia_Saida, for
                                                  ' example "com sequência 87".
                                                  Dim Mensagem As String = String.Format("Foi criada a saída, com sequência {0}, para essa O.S. Deseja abri-la?" & vbCrLf & vbCrLf &
                                                                                         "Para que uma O.S. seja visualizada corretamente, a tela de Saídas deve estar configurada com a tabela de preços e os vendedores para serem mostrados na linha dos produtos.",
                                                                                         Retorno.Sequencia_Saida)
                                                  Dim Dialogo_Saida As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem,
                                                                                   New String() {"Sim", "Não"},
                                                                                   New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                                                                   False, "Não", Tamanhos_Dialogo_Modal.Grande, Nothing, Nothing, False, "", True, False)
                                                  ' "Sim" opens the new sale on its own screen, found by its Ordem.
                                                  AddHandler Dialogo_Saida.Dialogo_Concluido, Sub(Dlg, args)
                                                                                                  If Dlg.Botao_Selecionado <> "Sim" Then Exit Sub
                                                                                                  Dim Tela As New Tela_Movimento_Saida(False)
                                                                                                  Tela.Configurar(Tela_Pai.Menu_Pai, Tela_Pai.Menu_Pai.Movimento, "Saídas", False)
                                                                                                  Tela_Pai.Menu_Pai.Desacoplar(Tela, False)
                                                                                                  Tela.Editar(Retorno.Ordem_Saida, True, 0, True)
                                                                                              End Sub
                                              End If
                                          End Sub, False, Nothing)
        End If
        _Espera_Gerar_Saida = Nothing
    End Sub

    ''' <summary>
    ''' The menu entry's name, as returned by Retorna_Menu_Clicado, picks the action. A name outside
    ''' the three cases does nothing.
    ''' </summary>
    Private Sub Menu_Opcoes_OS_Click_1(sender As Object, e As RoutedEventArgs)
        Dim Menu_Clicado As String = Funcoes.Menus.Retorna_Menu_Clicado(CType(e.OriginalSource, JaltaRioMenuItem))

        Select Case Menu_Clicado
            Case "MENU_CONFIGURAR_TELA"
                If Not _Permite_Abrir_Configuracao Then
                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para abrir a tela de configurações.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, B_Novo, Nothing, "", TextAlignment.Center, False, True, False)
                    Exit Sub
                End If

                _Tela_Configuracao_Ordem_Servico = New Tela_Movimento_Ordem_Servico_Manutencao_Configuracoes
                _Tela_Configuracao_Ordem_Servico.Tela_Pai = Me
                Modulo_Animacoes.Exibir_Tela(_Tela_Configuracao_Ordem_Servico, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

            ' The attendance sheet needs a saved order. Its screen gets the order's Ordem and
            ' returns focus to B_Novo when it closes.
            Case "B_IMPRIMIR_ORDEM_ATENDIMENTO"
                If Controlador.Linha.Ordem = 0 Then
                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "É necessário gravar uma OS antes.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, B_Buscar, Nothing, "", TextAlignment.Center, False, True, False)
                    Exit Sub
                End If

                Dim Tela_Ordem_Atendimento As New UC_Movimento_Ordem_Servico_Ordem_Atendimento(Controlador.Linha.Ordem)
                AddHandler Tela_Ordem_Atendimento.Fechou_Tela, Sub() B_Novo.Focus()
                Modulo_Animacoes.Exibir_Tela(Tela_Ordem_Atendimento, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

            Case "B_IMPRIMIR_TICKET"
                Imprime_Ticket()
        End Select
    End Sub

    ''' <summary>
    ''' The layout search lists only layouts whose Tipo_Layout equals the code of Ticket_Nao_Fiscal
    ''' turned into a string. The chosen layout is printed by
    ''' Busca_Basico_Ticket_Selecionou_Entidade.
    ''' </summary>
    Private Sub Imprime_Ticket()
        If Controlador.Linha.Ordem = 0 Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Encontre ou grave uma O.S. antes.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Dim Ordem_Layout As String = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Layout_Configuravel.Enum_Tipos_Layout.Ticket_Nao_Fiscal))

        ' Busca o ticket customizado a ser utilizado para efetuar a impressao.
        Dim Busca As New Tela_Busca_Basicos(Of Layout_Impressao, Layout_Impressao)(Tela_Raiz, Tela_Em_Si,
                                                                                    "Layouts de Ticket - Busca",
                                                                                    B_Buscar, Nothing, "", Nothing,
                                                                                    Function(F) F.Tipo_Layout = Ordem_Layout,
                                                                                    {"Nome", "Ordem", "Formato_Layout"},
                                                                                    "", {"Nome"},
                                                                                    Nothing, Nothing, B_Buscar, False, False, Nothing, Nothing,
                                                                                    Ambiente.Estilo_Borda_Fundo_Modulos.Janela, 0, True, True, True, "", Nothing,
                                                                                    S9DbContext.Modelo_Base.Geral, Nothing)
        AddHandler Busca.Selecionou_Entidade, AddressOf Busca_Basico_Ticket_Selecionou_Entidade
    End Sub

    Private Sub Busca_Basico_Ticket_Selecionou_Entidade(Entidades_Selecionadas As List(Of Layout_Impressao))

        ' Only the first selected layout is printed. Formato_Layout "M" sets the matrix flag.
        ' Nothing, or an empty list, prints nothing.
        If Entidades_Selecionadas Is Nothing Then Exit Sub
        Dim TicketLayout = Entidades_Selecionadas.FirstOrDefault
        If TicketLayout IsNot Nothing Then
            Impressao_Ticket_Customizada(TicketLayout.Ordem, TicketLayout.Formato_Layout = "M")
        End If

    End Sub

    ''' <summary>
    ''' Prints the order's movement in the layout chosen, on the computer's ticket printer (or the one the user picks;
    ''' a blank choice cancels), behind a wait indicator that goes once the report opened or failed.
    ''' </summary>
    Private Sub Impressao_Ticket_Customizada(Ordem_Layout As Integer, Ticket_Matricial As Boolean)
        ' The computer's default ticket printer comes first. Without one, the user picks a
        ' printer, and a blank pick stops before any spinner is shown.
        Dim Impressora As String = Ambiente.Computador_Atual.Impressora_Padrao_Ticket
        If String.IsNullOrWhiteSpace(Impressora) Then
            Impressora = Relatorio.Mostrar_Tela_Selecionar_Impressora().Nome
            If String.IsNullOrWhiteSpace(Impressora) Then Exit Sub
        End If
        ' The order is read into a local before the spinner appears, and the callback prints that
        ' value.
        Dim Ordem_Movimento = Controlador.Linha.Ordem
        Dim Espera As New Espera_Circular
        Modulo_Animacoes.Exibir_Tela(Espera, Tela_Raiz, Tela_Em_Si, False, 300, 0, True,
                                     Sub()
                                         Try
                                             Modulo_Relatorios.Imprimir_Relatorio_Paginado_v2(Tipos_Relatorio.Movimento, -1, "", Ordem_Layout, False, True, Impressora, True, Ordem_Movimento:=Ordem_Movimento)
                                             Modulo_Animacoes.Ocultar_Tela(Espera, 300, 0, True, Nothing, False, Nothing)
                                         Catch ex As Exception
                                             Modulo_Animacoes.Ocultar_Tela(Espera, 300, 0, True,
                                                                           Sub()
                                                                               Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
                                                                           End Sub, False, Nothing)
                                         End Try
                                     End Sub, Nothing, True, Nothing)
    End Sub

    ''' <summary>
    ''' Handled is set first and reset only in Case Else, so F1, F2, F11 and Escape are always
    ''' consumed. For example, F2 while B_Gravar is disabled is swallowed and does nothing.
    ''' </summary>
    Private Sub Tela_Movimento_Ordem_Servico_Manutencao_KeyDown(sender As System.Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True
        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Key.F2 ' Gravar
                If B_Gravar.IsEnabled Then
                    ' Focus moves to B_Gravar before saving. Under WPF's default LostFocus update,
                    ' any text box being edited then writes its value to its binding first.
                    B_Gravar.Focus()
                    B_Gravar.Gravar(False)
                End If
            Case Key.F11 ' Buscar
                If B_Buscar.IsEnabled Then B_Buscar_Click()
            Case Key.Escape ' Sair
                If Me.IsEnabled Then Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select
    End Sub

    ''' <summary>
    ''' Also run by F11 and by Editar when an order is not found. The unsaved-changes question is
    ''' asked only for open orders. The checkout is released before the screen disables itself and
    ''' hands control back to the host.
    ''' </summary>
    Private Sub B_Buscar_Click() Handles B_Buscar.Click
        If Not Controlador.Controlador_Movimento_Ordem_Servico.Linha.Fechada AndAlso
            Not DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub
        If Controlador.Controlador_Checkout IsNot Nothing Then
            Controlador.Controlador_Checkout.Fechou_Movimento(Controlador.Linha.Ordem)
        End If
        Me.IsEnabled = False
        Tela_Pai.Remove_Tela()
    End Sub

#Region "Botões Apagar Relatório"
    ''' <summary>
    ''' Deleting passes three gates before the confirmation: branches using the fiscal modules
    ''' cannot delete an order with imported records, the user needs the delete permission for
    ''' "Manutencao_OS", and the user must answer "Sim".
    ''' </summary>
    Private Sub B_Apagar_OS_Click() Handles B_Apagar_OS.Click
        ' Verifica se a filial utiliza o sistema para emissão de documentos fiscais
        If Ambiente.Filial_Atual.Instancia.Utilizo_Modulos_Fiscais AndAlso
            Controlador.Controlador_Movimento_Ordem_Servico.Controlador_Movimento_Ordem_Servico_Importada.Lista.Count > 0 Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Por utilizar o sistema nesta filial para emissão de documentos fiscais, esta função está desabilitada", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Me.B_Apagar_OS, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' Verifica permissão do usuário autenticado para apagar o registro.
        If Not Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Manutencao_OS", Classe_Segurancas.Tipo_Funcao.Exclusao, Relatorio.Retorno_Foco, "", True) Then Exit Sub

        Dim dialog As New Dialogo(Tela_Raiz, Tela_Em_Si, "Apagar", "Deseja apagar esse registro?",
                                  New String() {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                  False, "Não", Tamanhos_Dialogo_Modal.Grande, Nothing, Nothing, False, "", True, False)
        AddHandler dialog.Dialogo_Concluido,
            Sub(d, args)
                If d.Botao_Selecionado = "Não" Then
                    B_Apagar_OS.Focus()
                Else
                    Try
                        ' Both texts are built before Apagar_Linha, from the row as it is before
                        ' the delete. For example: "Ordem:15 Número:7 Total:… Efetivado
                        ' Estoque:Sim Efetivado Financeiro:Não".
                        Dim Item As String = Controlador.Linha.Ordem & " - Sequência: " & Controlador.Linha.Sequencia
                        Dim Texto_Novo_Log As Object = "Ordem:" & Controlador.Linha.Ordem & " Número:" & Controlador.Controlador_Movimento_Ordem_Servico.Linha.Numero & " Total:" & Controlador.Linha.Preco_Total_Com_Desconto_Somado & " Efetivado Estoque:" & IIf(Controlador.Linha.Efetivado_Estoque, "Sim", "Não") & " Efetivado Financeiro:" & IIf(Controlador.Linha.Efetivado_Financeiro, "Sim", "Não")
                        Controlador.Apagar_Linha()
                        Grava_Log("Apagou registro: " & Item, Tipo_Log.Exclusao)
                        S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.ORDEM_SERVICO,
                                                              S9_Classe_Dados.Util.Log.[Enum].Telas.MANUTENCAO_ORDEM_SERVICO,
                                                              S9_Classe_Dados.Util.Log.[Enum].Acao_BASICO.APAGOU,
                                                              CStr(Texto_Novo_Log))
                        ' The checker is restarted before B_Novo_Click, which calls Novo with
                        ' Verificar_DChecker True.
                        _DChecker.Start()
                        B_Novo_Click()

                    Catch ex As JaltaRio_Classe_Dados.Excecoes.Falha_Insercao
                        Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Me.B_Buscar, Nothing, "", TextAlignment.Center, False, True, False)
                    Catch ex As JaltaRio_Classe_Dados.Excecoes.Falha_Exclusao
                        ' Falha_Exclusao shows Mensagem_Geral. The other failures show Message.
                        ' Only an insertion failure sends focus to B_Buscar.
                        Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Mensagem_Geral, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Me.B_Apagar_OS, Nothing, "", TextAlignment.Center, False, True, False)
                    Catch ex As Exception
                        Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Me.B_Apagar_OS, Nothing, "", TextAlignment.Center, False, True, False)
                    End Try
                End If
            End Sub
    End Sub
#End Region

#Region "Botões Fechar/Reabrir Relatório"

    ''' <summary>
    ''' Closing needs PODE_FECHAR. The sale prompt appears only when CRIAR_SAIDA_AO_FECHAR_OS is set
    ''' and the order has at least one item. It is answered in
    ''' _Dialogo_Gerar_Saida_Dialogo_Concluido.
    ''' </summary>
    Private Sub B_Fechar_OS_Click() Handles B_Fechar_OS.Click
        Dim Slider_Item As JaltaRioSliderItem = Aba_Detalhes
        Dim Controle_A_Focar As Control = B_Gravar
        Dim Mensagem As String = ""
        If Not Controlador.Controlador_Permissoes.PODE_FECHAR Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para fechar Ordens de Serviço.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, B_Fechar_OS, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Try
            Controlador.Fechar_OS()
            Animar_Aba_Fechada(True)
            If Controlador.Controlador_Configuracao.CRIAR_SAIDA_AO_FECHAR_OS AndAlso
            Controlador.Controlador_Itens.Lista.Count > 0 Then
                'Pergunta se deseja gerar saída
                _Dialogo_Gerar_Saida = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção",
                                                   "Deseja gerar a saída desta OS?",
                                                   New String() {"Sim", "Não"},
                                                   New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                                   False, "Não", Tamanhos_Dialogo_Modal.Grande, Nothing, B_Novo, False, "", True, False)
            End If
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Same label replacement as in Gravar. Here Slider_Item starts as Aba_Detalhes, so a
            ' field name outside the eight detail cases still opens the details tab and focuses
            ' B_Gravar.
            Mensagem = ex.Message
            Select Case ex.Nome_Campo
                Case "Detalhe 1"
                    Mensagem = Mensagem.Replace(ex.Nome_Campo, Controlador.Controlador_Configuracao_Geral.NOME_DETALHE1)
                    Slider_Item = Aba_Detalhes
                    Controle_A_Focar = Me.UC_Detalhes.Detalhe_1_Text
                    Me.UC_Detalhes.Detalhe_1_Text.Mensagem_Erro = Mensagem

                Case "Detalhe 2"
                    Mensagem = Mensagem.Replace(ex.Nome_Campo, Controlador.Controlador_Configuracao_Geral.NOME_DETALHE2)
                    Slider_Item = Aba_Detalhes
                    Controle_A_Focar = Me.UC_Detalhes.Detalhe_2_Text
                    Me.UC_Detalhes.Detalhe_2_Text.Mensagem_Erro = Mensagem

                Case "Detalhe 3"
                    Mensagem = Mensagem.Replace(ex.Nome_Campo, Controlador.Controlador_Configuracao_Geral.NOME_DETALHE3)
                    Slider_Item = Aba_Detalhes
                    Controle_A_Focar = Me.UC_Detalhes.Detalhe_3_Text
                    Me.UC_Detalhes.Detalhe_3_Text.Mensagem_Erro = Mensagem

                Case "Detalhe 4"
                    Mensagem = Mensagem.Replace(ex.Nome_Campo, Controlador.Controlador_Configuracao_Geral.NOME_DETALHE4)
                    Slider_Item = Aba_Detalhes
                    Controle_A_Focar = Me.UC_Detalhes.Detalhe_4_Text
                    Me.UC_Detalhes.Detalhe_4_Text.Mensagem_Erro = Mensagem

                Case "Detalhe 5"
                    Mensagem = Mensagem.Replace(ex.Nome_Campo, Controlador.Controlador_Configuracao_Geral.NOME_DETALHE5)
                    Slider_Item = Aba_Detalhes
                    Controle_A_Focar = Me.UC_Detalhes.Detalhe_5_Text
                    Me.UC_Detalhes.Detalhe_5_Text.Mensagem_Erro = Mensagem

                Case "Detalhe 6"
                    Mensagem = Mensagem.Replace(ex.Nome_Campo, Controlador.Controlador_Configuracao_Geral.NOME_DETALHE6)
                    Slider_Item = Aba_Detalhes
                    Controle_A_Focar = Me.UC_Detalhes.Detalhe_6_Text
                    Me.UC_Detalhes.Detalhe_6_Text.Mensagem_Erro = Mensagem

                Case "Detalhe 7"
                    Mensagem = Mensagem.Replace(ex.Nome_Campo, Controlador.Controlador_Configuracao_Geral.NOME_DETALHE7)
                    Slider_Item = Aba_Detalhes
                    Controle_A_Focar = Me.UC_Detalhes.Detalhe_7_Text
                    Me.UC_Detalhes.Detalhe_7_Text.Mensagem_Erro = Mensagem

                Case "Detalhe 8"
                    Mensagem = Mensagem.Replace(ex.Nome_Campo, Controlador.Controlador_Configuracao_Geral.NOME_DETALHE8)
                    Slider_Item = Aba_Detalhes
                    Controle_A_Focar = Me.UC_Detalhes.Detalhe_8_Text
                    Me.UC_Detalhes.Detalhe_8_Text.Mensagem_Erro = Mensagem
            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "",
                           Tamanhos_Dialogo_Modal.Grande, Nothing, Nothing,
                           Sub()
                               If Slider_Item IsNot Nothing Then
                                   Slider_Menu.Seleciona_UserControl(Slider_Item.UserControl, Controle_A_Focar)
                               End If
                           End Sub,
                           "", TextAlignment.Center, False, True, False)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, B_Fechar_OS, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

    Private Sub B_Gravar_Valida_Gravacao(ByVal sender As Object, ByVal e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        ' The button's animations are cancelled, and the save and its spinner are handled by
        ' Gravar.
        e.Cancelar_Animacoes = True
        Gravar()
    End Sub

#End Region

#Region "Botões Novo/Buscar Relatório"
    Private Sub B_Novo_Click() Handles B_Novo.Click
        ' Passing True makes Novo ask before dropping unsaved changes on an open order.
        Novo(True, 0, False)
    End Sub

    Private Sub B_Reabrir_OS_Click() Handles B_Reabrir_OS.Click
        ' Reopening needs PODE_REABRIR. On success the "Ordem Fechada" ribbon is raised. A failure
        ' returns focus to B_Reabrir_OS.
        If Not Controlador.Controlador_Permissoes.PODE_REABRIR Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para reabrir Ordens de Serviço.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, B_Fechar_OS, Nothing, "", TextAlignment.Center, False, True, False)
        Else
            Try
                Controlador.Reabrir_OS()
                Animar_Aba_Fechada(False)

            Catch ex As Exception
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, B_Reabrir_OS, Nothing, "", TextAlignment.Center, False, True, False)
            End Try
        End If
    End Sub

#End Region

    Private Sub _DChecker_DirtyChanged(ByVal sender As DependencyObject, ByVal e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' B_Gravar is enabled exactly while the checker reports unsaved changes.
        Me.B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub _Controlador_Gravacao_Concluida(ByVal Erro As System.Exception) Handles _Controlador.Gravacao_Concluida
        ' The controller may raise this event away from the UI thread, so the spinner is hidden
        ' through the dispatcher. The Erro argument is not read here, because Gravar gets failures
        ' as exceptions.
        Me.Dispatcher.BeginInvoke(Sub()
                                      Modulo_Animacoes.Ocultar_Tela(_Espera_Gravar_OS, 300, 0, True, Nothing, False, Nothing)
                                      _Espera_Gravar_OS = Nothing
                                  End Sub)
    End Sub

    Private Sub Slider_Menu_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles Slider_Menu.SelectionChanged
        ' The pages' combos and grids raise SelectionChanged too; only a tab change goes on.
        If e.OriginalSource IsNot Slider_Menu Then Exit Sub

        ' Mostra ou esconde menu data 
        If Slider_Menu.SelectedIndex = 0 Then
            ' Tab 0 is the details page, and only there are the opening and change date icons
            ' shown.
            Coloca_PostIt_Data_Abertura()
            Coloca_PostIt_Data_Alteracao()
        Else
            Retira_PostIt_Data_Abertura()
            Retira_PostIt_Data_Alteracao()
        End If

        ' Atribui Datacontext
        If Me.Aba_Itens_Utilizados.IsSelected Then
            ' Both the items tab and the services tab edit Controlador_Itens.Linha. Only the
            ' selected tab is bound; the other is unbound. The row is then reset with the
            ' price table for that tab. A page not shown yet has no header: its Loaded builds it,
            ' bound to Controlador_Itens.
            If UC_Itens_Utilizados.UC_Prod_Serv_Cabecalho IsNot Nothing Then UC_Itens_Utilizados.UC_Prod_Serv_Cabecalho.DataContext = Controlador.Controlador_Itens
            UC_Itens_Utilizados.DataContext = Controlador
            UC_Servicos.DataContext = Nothing
            If UC_Servicos.UC_Prod_Serv_Cabecalho IsNot Nothing Then UC_Servicos.UC_Prod_Serv_Cabecalho.DataContext = Nothing

            ' The items tab starts its line with the product price table.
            Me.Inicializa_Linha_Item(Controlador.Ordem_Tabela_Preco_Produto)
        ElseIf Me.Aba_Servicos_Utilizar.IsSelected Then
            UC_Servicos.DataContext = Controlador
            If UC_Servicos.UC_Prod_Serv_Cabecalho IsNot Nothing Then UC_Servicos.UC_Prod_Serv_Cabecalho.DataContext = Controlador.Controlador_Itens
            If UC_Itens_Utilizados.UC_Prod_Serv_Cabecalho IsNot Nothing Then UC_Itens_Utilizados.UC_Prod_Serv_Cabecalho.DataContext = Nothing
            UC_Itens_Utilizados.DataContext = Nothing

            ' The services tab starts its line with the service price table.
            Me.Inicializa_Linha_Item(Controlador.Ordem_Tabela_Preco_Servico)
        End If

    End Sub

    Private Sub B_Email_Click(sender As Object, e As RoutedEventArgs) Handles B_Email.Click
        ' E-mail needs Corporate and an order that has been found or saved. The order is sent
        ' through Classe_Envio_Email_Ordens_Servico, built on the current controller.
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Relatorio.Retorno_Foco, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        If Controlador.Linha.Ordem = 0 Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Encontre ou grave uma O.S. antes.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Dim Controle_Email = New UC_Enviar_Email(Of Classe_Envio_Email_Ordens_Servico)(Tela_Raiz, Tela_Em_Si,
                                                              New Classe_Envio_Email_Ordens_Servico(Controlador),
                                                              "", Ambiente.Estilo_Borda_Fundo_Modulos.Janela, B_Email)
        Modulo_Animacoes.Exibir_Tela(Controle_Email, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    Private Sub B_Ticket_Click(sender As Object, e As RoutedEventArgs) Handles B_Ticket.Click
        ' Same path as the B_IMPRIMIR_TICKET menu entry.
        Imprime_Ticket()
    End Sub

    Public Sub Grava_Log(Descricao As String, Tipo As Tipo_Log)
        ' Each entry carries this screen's Tela_Enum, the current order's Ordem and the current
        ' branch. Delete calls this after Apagar_Linha.
        Gravar_Log(Modulo_Log.Classe_Transacao, Tela_Enum, Tipo, Nivel_Log.Normal, Descricao, Controlador.Linha.Ordem, 0, "", Ambiente.Filial_Atual.Instancia.Ordem, 0, False)
    End Sub
End Class
