' Runs the settlement of a consignment, either purchase or sale depending on the direction given
' to the constructor. A Classe_Consignacao controller is bound as the DataContext. The user moves
' through a slider of search, items and summary child controls, which are found lazily in the
' visual tree and cached. The settle button, or F2, calls the controller's Consignar, then reports
' or logs the generated sequences, and routes failures to the summary field or grid row involved.
' A dirty checker is restarted after each reset and each successful settlement, and it asks for
' confirmation before restarting or closing.
Imports System.Data.Entity
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports System.ComponentModel
Imports System.Data.Linq.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Imports System.Data.SqlClient
Imports S9_Ambiente.Enumerador.Movimento.Consignacao
Imports S9_Ambiente.Enumerador.Movimento

Public Class DockableScreen3
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Passed to the help lookup when F1 is pressed.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.T_CONSIGNACAO_ACERTO

    '----------------------------------------------------------------------------------------------------
    'GERENCIADOR DE ALTERAÇÕES
    '----------------------------------------------------------------------------------------------------
    Private WithEvents _DChecker As New S9_DirtyChecker.DirtyChecker


    '----------------------------------------------------------------------------------------------------
    'VARIÁVEIS
    '----------------------------------------------------------------------------------------------------
    Private _Controlador As Classe_Consignacao
    ''' <summary>
    ''' The setter raises PropertyChanged but does not touch DataContext, so callers that swap the
    ''' controller must rebind DataContext themselves, as Reiniciar does.
    ''' </summary>
    Public Property Controlador As Classe_Consignacao
        Get
            Return _Controlador
        End Get
        Set(value As Classe_Consignacao)
            _Controlador = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Controlador"))
        End Set
    End Property

    Private _Tela_Busca As ConsignmentSearch
    ''' <summary>
    ''' The lookup runs only while the cache is Nothing, so a miss is retried on the next access and
    ''' a hit is reused from then on.
    ''' </summary>
    Private ReadOnly Property Tela_Busca As ConsignmentSearch
        Get
            If _Tela_Busca Is Nothing Then
                _Tela_Busca = Arvore_Visual.Localiza_Visual_Child(Of ConsignmentSearch)(Me, False)
            End If
            Return _Tela_Busca
        End Get
    End Property

    Private _Tela_Itens As ConsignmentItemsControl
    ''' <summary>
    ''' Same lazy visual-tree lookup and caching as Tela_Busca. Its DataGrid_Produtos is used to
    ''' read and set the selected item.
    ''' </summary>
    Private ReadOnly Property Tela_Itens As ConsignmentItemsControl
        Get
            If _Tela_Itens Is Nothing Then
                _Tela_Itens = Arvore_Visual.Localiza_Visual_Child(Of ConsignmentItemsControl)(Me, False)
            End If
            Return _Tela_Itens
        End Get
    End Property

    Private _Tela_Resumo As SummaryScreen
    ''' <summary>
    ''' Same lazy lookup. It gives the summary fields that required-field errors are routed to.
    ''' </summary>
    Private ReadOnly Property Tela_Resumo As SummaryScreen
        Get
            If _Tela_Resumo Is Nothing Then
                _Tela_Resumo = Arvore_Visual.Localiza_Visual_Child(Of SummaryScreen)(Me, False)
            End If
            Return _Tela_Resumo
        End Get
    End Property
    '----------------------------------------------------------------------------------------------------
    'DECLARAÇÕES NECESSÁRIAS
    '----------------------------------------------------------------------------------------------------
    Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    '----------------------------------------------------------------------------------------------------
    'MÉTODOS NECESSÁRIOS
    '----------------------------------------------------------------------------------------------------
    Sub New(Entrada_Saida As Enumerador.Tipos_Operacao)
        InitializeComponent()
        ' Assigns the backing field directly, so no PropertyChanged is raised during construction.
        ' The DataContext is set explicitly on the next line.
        Me._Controlador = New Classe_Consignacao(Entrada_Saida)
        Me.DataContext = Me.Controlador

    End Sub
    ''' <summary>
    ''' Every key starts as handled, and only the Case Else branch hands unlisted keys back to WPF.
    ''' </summary>
    Private Sub Tela_Consignacao_Acerto_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        e.Handled = True

        Select Case e.Key

            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

            Case Key.F2

                e.Handled = True

                ' F2 settles only under the same conditions as clicking: the summary tab is
                ' selected and the settle button is enabled, which stays false after a successful
                ' settlement.
                If Me.Aba_Resumo.IsSelected = True AndAlso Me.B_Consignar.IsEnabled = True Then
                    B_Consignar_Click()
                End If

            Case Key.Escape

                ' Escape closes only when the control buttons are enabled, going through Fechar
                ' rather than closing directly.
                If Me.Botoes_Controle_Tela.IsEnabled = True Then
                    Me.Botoes_Controle_Tela.Fechar()
                End If

            Case Else
                e.Handled = False

        End Select
    End Sub
    ''' <summary>
    ''' Builds a fresh controller with the same direction, rebinds DataContext, and restarts the
    ''' dirty checker so the empty state counts as unchanged. It then returns to the search step,
    ''' clears the product code filter and writes a log entry.
    ''' </summary>
    Private Sub Reiniciar()
        Me.Controlador = New Classe_Consignacao(Me.Controlador.Entrada_Saida)
        Me.DataContext = Me.Controlador
        Me._DChecker.Start()
        Me.Slider_Menu.Seleciona_UserControl(Of ConsignmentSearch)(Nothing, Nothing)

        ' CType throws if the selection tab's control is not a ConsignmentSearch.
        Dim Tela_Selecao = CType(Aba_Selecao.UserControl, ConsignmentSearch)
        Tela_Selecao.Detalhe_Prod_Serv_Busca.Codigo = Nothing

        Grava_Log_V2(S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.INICIAR_OPERACAO, "Recomeçou acerto de consignação", Me.Controlador.Entrada_Saida)

    End Sub

    Sub B_Recomecar_Click() Handles B_Recomecar.Click
        ' A declined confirmation leaves the current settlement untouched. Consignar also calls
        ' this method when OCULTAR_OPERACOES is set, right after restarting the checker.
        If Me._DChecker.Confirma_Cancelar_Alteracoes(Me.B_Recomecar, "O acerto desta consignação ainda não foi concluído. Deseja sair assim mesmo?", False) = False Then Exit Sub

        Me.Reiniciar()
    End Sub

    ''' <summary>
    ''' Shows a waiting spinner and advances to the items step only when the controller's list has
    ''' at least one entry. An empty or null list keeps the user on the current step.
    ''' </summary>
    Async Sub B_Prosseguir_Click() Handles B_Prosseguir.Click
        'Carrega os itens da consignação
        Dim Espera As New Espera_Circular
        Modulo_Animacoes.Exibir_Tela(Espera, Me.Tela_Raiz, Me.Tela_em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        Try
            Await Me.Dispatcher.InvokeAsync(Sub()
                                                If Me.Controlador.Lista IsNot Nothing AndAlso Me.Controlador.Lista.Count > 0 Then
                                                    Me.Slider_Menu.Seleciona_UserControl(Of ConsignmentItemsControl)(Nothing, Nothing)
                                                End If
                                            End Sub)
        Finally
            ' Running this in Finally hides the spinner even if the navigation throws.
            Me.Dispatcher.Invoke(Sub() Modulo_Animacoes.Ocultar_Tela(Espera, 300, 0, True, Nothing, False, Nothing))
        End Try
    End Sub

    Sub B_Consignar_Click() Handles B_Consignar.Click

        ' Picks items that have no price table (order 0) but some movement. For example, an item
        ' with table 0 and 2 returned units is picked, while an item with table 0 and all
        ' quantities zero, or one with table 5, is ignored.
        Dim Itens As IEnumerable(Of Integer?) = (From Item As Consignacao_AcertoDetalhe In Controlador.Lista
                                                 Where Item.Ordem_Tabela_Preco = 0 AndAlso
                           (Item.Quantidade_Devolvida > 0 OrElse
                            Item.Quantidade_Consignada > 0 OrElse
                            Item.Quantidade_Efetivada > 0) = True
                                                 Select Item.Ordem_Tabela_Preco)

        ' A table is asked for only when the search was made without prices and such items exist.
        If Controlador.Tipo_Preco_Busca = Tipo_Preco.SEM_PRECO AndAlso Itens.Any = True Then
            Dialogo_Modal.Mostrar("Atenção", "Alguma(s) consignação(ões) não possui tabela de preços." & vbCrLf &
                                     "Selecione uma tabela para ser utilizada no(s) acerto(s) sem tabela de preço.", B_Consignar, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Small)

            ' The settlement then continues in the Concluiu_Troca handler, and Exit Sub keeps it
            ' from also running here without a table.
            Dim Controle_Busca As New UC_Consignacao_Tabela_Preco(Controlador.Entrada_Saida)

            AddHandler Controle_Busca.Concluiu_Troca, Sub(Ordem_Tabela As Integer)
                                                          ' A returned order of 0 means no table was chosen,
                                                          ' so the settlement is cancelled with a message.
                                                          ' Otherwise the chosen order is passed to Consignar.
                                                          If Ordem_Tabela = 0 Then
                                                              Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "Nenhuma tabela de preço foi selecionada." & vbCrLf &
                                                                  "O processo será cancelado.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Small, Nothing, B_Consignar, Nothing, "", TextAlignment.Center, False, True, False)
                                                          Else
                                                              Me.Consignar(Ordem_Tabela)
                                                          End If
                                                      End Sub

            Modulo_Animacoes.Exibir_Tela(Controle_Busca, Me.Tela_Raiz, Me.Tela_em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

            Exit Sub

        End If

        ' With no missing tables, this settles with the default order 0.
        Me.Consignar()

    End Sub
    ''' <summary>
    ''' Runs the controller's settlement on the dispatcher and awaits it. Exceptions from the lambda
    ''' come back through the Await to the typed catch blocks below. After success it logs or lists
    ''' each generated sequence, depending on whether the configuration makes its stock effective.
    ''' </summary>
    Private Async Sub Consignar(Optional Ordem_Tabela_Preco As Integer = 0)

        Dim Controle_Erro As Control = Nothing

        Try
            Await Me.Dispatcher.InvokeAsync(
                Sub()
                    ' The settlement's movements are written first; a refusal reaches the catch blocks below.
                    Me.Controlador.Consignar(Ordem_Tabela_Preco)
                    ' Restarting right after success keeps the settled state from counting as
                    ' unsaved changes.
                    Me._DChecker.Start()

                    ' With OCULTAR_OPERACOES on, the screen resets at once, and none of the
                    ' sequence logs or warnings below are produced.
                    If Me.Controlador.Controlador_Configuracao.OCULTAR_OPERACOES = True Then
                        Me.B_Recomecar_Click()
                        Exit Sub
                    End If

                    ' Disabling the button, which F2 also checks, blocks submitting the same
                    ' settlement a second time.
                    Me.B_Consignar.IsEnabled = False
                    Me._DChecker.Start()

                    Dim Sequencias_NAO_EFETIVADAS As New List(Of String)
                    Dim Mensagem_Sequencia As String = ""

                    'CASO O USUÁRIO SELECIONE PARA EFETIVAR
                    If Controlador.Controlador_Configuracao.EFETIVAR_COMPRA_VENDA OrElse Controlador.Sequencia_Efetivacao_Gerada = 0 Then
                        ' The enclosing If is entered when purchase/sale effectuation is on or no
                        ' sale sequence was generated. A log is written only when both
                        ' effectuation is on and a sequence exists.
                        If Controlador.Controlador_Configuracao.EFETIVAR_COMPRA_VENDA = True AndAlso Controlador.Sequencia_Efetivacao_Gerada <> 0 Then
                            Dim Nova_Entrada_Venda As String = "Nova Efetivação " & Controlador.Detalhe_Operacao_Venda.Valor_Chave.ToString & " gerada com a sequência: " & Controlador.Sequencia_Efetivacao_Gerada.ToString

                            Grava_Log_V2(S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.INICIAR_OPERACAO, Nova_Entrada_Venda, Controlador.Entrada_Saida)
                        End If
                    Else
                        ' Reached when effectuation is off and a sequence was generated. The
                        ' integer is stored as text, for example 57 becomes "57".
                        Sequencias_NAO_EFETIVADAS.Add(Controlador.Sequencia_Efetivacao_Gerada)
                    End If

                    ' A zero sequence means no return was generated, so it is neither listed nor
                    ' logged.
                    If Controlador.Controlador_Configuracao.EFETIVAR_DEVOLUCAO = False AndAlso Controlador.Sequencia_Devolucao_Gerada <> 0 Then
                        Sequencias_NAO_EFETIVADAS.Add(Controlador.Sequencia_Devolucao_Gerada)
                    ElseIf Controlador.Controlador_Configuracao.EFETIVAR_DEVOLUCAO = True AndAlso Controlador.Sequencia_Devolucao_Gerada <> 0 Then
                        Dim Nova_Devolucao As String = "Nova Devolução " & Controlador.Detalhe_Operacao_Devolucao.Valor_Chave.ToString & " gerada com a sequência: " & Controlador.Sequencia_Devolucao_Gerada.ToString

                        Grava_Log_V2(S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.INICIAR_OPERACAO, Nova_Devolucao, Controlador.Entrada_Saida)
                    End If

                    ' Same rule for the new consignment: listed when not effectuated, logged when
                    ' effectuated, and skipped when the sequence is 0.
                    If Controlador.Controlador_Configuracao.EFETIVAR_NOVA_CONSIGNACAO = False AndAlso Controlador.Sequencia_Consignacao_Gerada <> 0 Then
                        Sequencias_NAO_EFETIVADAS.Add(Controlador.Sequencia_Consignacao_Gerada)
                    ElseIf Controlador.Controlador_Configuracao.EFETIVAR_NOVA_CONSIGNACAO = True AndAlso Controlador.Sequencia_Consignacao_Gerada <> 0 Then
                        Dim Nova_Consignacao As String = "Nova Consignação " & Controlador.Detalhe_Operacao_Consignacao.Valor_Chave.ToString & " gerada com a sequência: " & Controlador.Sequencia_Consignacao_Gerada.ToString

                        Grava_Log_V2(S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.INICIAR_OPERACAO, Nova_Consignacao, Controlador.Entrada_Saida)
                    End If

                    ' The message is worded as plural or singular by count. For example, sequences
                    ' 57 and 58 give "As Sequências 57,58 NÃO tiveram…", while 57 alone gives "A
                    ' Sequência 57 NÃO teve…". The join uses no space after the comma.
                    If Sequencias_NAO_EFETIVADAS.Count > 1 Then
                        Mensagem_Sequencia = "As Sequências "
                        Mensagem_Sequencia &= String.Join(",", Sequencias_NAO_EFETIVADAS)
                        Mensagem_Sequencia &= " NÃO tiveram seu estoque efetivado e precisam ser efetivadas manualmente."
                    ElseIf Sequencias_NAO_EFETIVADAS.Count > 0 Then
                        Mensagem_Sequencia = "A Sequência "
                        Mensagem_Sequencia &= String.Join(",", Sequencias_NAO_EFETIVADAS)
                        Mensagem_Sequencia &= " NÃO teve seu estoque efetivado e precisa ser efetivada manualmente."
                    End If

                    ' An empty list leaves the message empty, so no warning is shown.
                    If Mensagem_Sequencia <> "" Then
                        Dialogo_Modal.Mostrar("Atenção", Mensagem_Sequencia, Me.B_Consignar, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Small)
                    End If
                End Sub)

        Catch Ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            Me.Dispatcher.Invoke(
                Sub()
                    ' Maps the reported field name, for either direction, to the summary control
                    ' that holds it. That control gets the error text and is passed to the dialog.
                    ' Names not listed leave Controle_Erro as Nothing.
                    Select Case Ex.Nome_Campo
                        Case "Operação de Venda de Produtos Consignados - Saída", "Operação de Compra de Produtos Consignados - Entrada"
                            Controle_Erro = Me.Tela_Resumo.Operacao_Busca
                            Me.Tela_Resumo.Operacao_Busca.Mensagem_Erro = Ex.Message
                        Case "Devolução - Entrada", "Devolução - Saída"
                            Controle_Erro = Me.Tela_Resumo.Operacao_Devolucao_Busca
                            Me.Tela_Resumo.Operacao_Devolucao_Busca.Mensagem_Erro = Ex.Message
                        Case "Operação de Nova Consignação - Saída", "Operação de Nova Consignação - Entrada"
                            Controle_Erro = Me.Tela_Resumo.Operacao_Consignacao_Busca
                            Me.Tela_Resumo.Operacao_Consignacao_Busca.Mensagem_Erro = Ex.Message
                        Case "Data de Acerto"
                            Controle_Erro = Me.Tela_Resumo.Data_Acerto
                            Me.Tela_Resumo.Data_Acerto.Mensagem_Erro = Ex.Message
                    End Select

                    Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", Ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Small, Nothing, Controle_Erro, Nothing, "", TextAlignment.Center, False, True, False)
                End Sub)

        Catch Ex As S9_Excecao.Consignacao.Saldo_ErradoException
            Me.Dispatcher.Invoke(
                Sub()
                    ' Switches to the items step and selects the item the exception carries, so
                    ' the user sees which row has the wrong balance.
                    Me.Slider_Menu.Seleciona_UserControl(Of ConsignmentItemsControl)(Nothing, Nothing)
                    Me.Tela_Itens.DataGrid_Produtos.SelectedItem = Ex.Item

                    Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", Ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Small, Nothing, Controle_Erro, Nothing, "", TextAlignment.Center, False, True, False)
                End Sub)

        Catch Ex As Exception
            Me.Dispatcher.Invoke(
                Sub()
                    ' Any other failure shows only its message, with Controle_Erro still Nothing.
                    Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", Ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Small, Nothing, Controle_Erro, Nothing, "", TextAlignment.Center, False, True, False)
                End Sub)
        End Try

    End Sub

    Private Sub Slider_Menu_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles Slider_Menu.SelectionChanged

        ' Returning to the first slider position also reselects the selection tab.
        If Me.Slider_Menu.SelectedIndex = 0 Then
            Me.Aba_Selecao.IsSelected = True
        End If

        ' Calculated values are refreshed on every step change unless the settlement is blocked.
        If Controlador.Bloquear_Acerto = False Then
            Me.Controlador.Atualiza_Calculados()
        End If
    End Sub

    Private Sub Menu_Configurar_Tela_MouseUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Menu_Configurar_Tela.MouseUp

        ' The settings screen receives this screen as its owner.
        Dim tela_Config As New ConsignmentSettingsScreen(Me)
        Exibir_Tela(tela_Config, Tela_Raiz, Tela_em_Si, True, 300, 0, True, Nothing, New Thickness(25, 25, 25, 25), True, Nothing)

    End Sub
    Private Sub Tela_Consignacao_Acerto_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Notifies bindings on that property name once the visual tree exists.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Label_Compra_Venda"))

        ' The checker gets its container only here, after loading, rather than in the constructor.
        Me._DChecker.Container = Me

    End Sub

    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As System.Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        ' Setting Cancelar keeps the screen open when the user declines to discard an unfinished
        ' settlement.
        If Me._DChecker.Confirma_Cancelar_Alteracoes(Me.B_Recomecar, "O acerto desta consignação ainda não foi concluído. Deseja sair assim mesmo?", False) = False Then e.Cancelar = True
    End Sub

    Private Sub B_Detalhe_Entrada_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Detalhe_Entrada.Click
        Dim Controle_Busca As New UC_Consignacao_Detalhe_Entradas

        Exibir_Tela(Controle_Busca, Me.Tela_Raiz, Me.Tela_em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    Private Sub B_Info_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Info.Click
        Carregar_Detalhes_Item_Selecionado()
    End Sub
    ''' <summary>
    ''' Does nothing when no grid item is selected. Otherwise it shows a spinner while the
    ''' price-table configuration for the item's table order is fetched, then hides it.
    ''' </summary>
    Async Sub Carregar_Detalhes_Item_Selecionado()

        Dim Item_Selecionado As Consignacao_AcertoDetalhe = CType(Me.Tela_Itens.DataGrid_Produtos.SelectedItem, Consignacao_AcertoDetalhe)

        If Item_Selecionado Is Nothing Then Exit Sub

        Dim Espera As New Espera_Circular
        Modulo_Animacoes.Exibir_Tela(Espera, Me.Tela_Raiz, Me.Tela_em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        Dim Configuracao_Detalhe_Item As Detalhe_Configuracao_Tabela_Preco = Detalhe_Configuracao_Tabela_Preco.Buscar.ByChaveEstrangeira(Item_Selecionado.Ordem_Tabela_Preco)

        Await Me.Dispatcher.InvokeAsync(Sub() Modulo_Animacoes.Ocultar_Tela(Espera, 300, 0, True, Nothing, False, Nothing))

    End Sub
    ''' <summary>
    ''' Always logs under the consignment module. The screen tag is the purchase one for COMPRA and
    ''' the sale one for any other direction.
    ''' </summary>
    Sub Grava_Log_V2(ByVal Tipo As S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO, ByVal Texto As String, Entrada_Saida As Enumerador.Tipos_Operacao)
        S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.CONSIGNACAO,
                                              If(Entrada_Saida = Enumerador.Tipos_Operacao.COMPRA,
                                                 S9_Classe_Dados.Util.Log.[Enum].Telas.T_CONSIGNACAO_ACERTO_COMPRA,
                                                 S9_Classe_Dados.Util.Log.[Enum].Telas.T_CONSIGNACAO_ACERTO_VENDA),
                                              Tipo, Texto)
    End Sub

End Class
