' Shows the latest stock movements of the product open in a parent Tela_ProdServ screen and lets
' the user jump from a listed movement to its full entry or exit screen. The constructor takes its
' controller from the parent's product controller and logs the navigation. The first Loaded event
' adapts the grid columns to the product type, shows a circular wait animation and starts a search
' through the controller with an empty filter. Clicking a row's operation either opens the
' matching movement screen on the parent's menu or shows a dialog saying the operation has no
' sequence. The Back button and Escape both ask the parent to remove this screen.
Imports S9_Funcoes
Imports S9_Classes
Imports JaltaRio_Funcoes
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports JaltaRioControls
Imports System.Windows
Imports S9_Utilitarios_Dados
Imports S9_Recursos
Imports S9_Classe_Dados

''' <summary>
''' Works only inside a Tela_ProdServ, because the parent supplies the controller, the logging, the
''' menu used to open movement screens and the removal of this screen.
''' </summary>
Public Class ProdServUltimasMovimentacoesScreen

#Region "Atributos"

    ' Tela pai
    Private _Tela_Pai As Tela_ProdServ

    ' Espera na pesquisa
    Private _Espera_Pesquisa As Espera_Circular

#End Region

#Region "Controlador"

    ''' <summary>
    ''' Declared WithEvents so that the Handles clause on _Controlador_Pesquisa_Concluida can attach
    ''' to it; the instance is taken from the parent's product controller rather than created here.
    ''' </summary>
    Private WithEvents _Controlador As Classe_ProdServ_Ultimas_Movimentacoes

    ''' <summary>
    ''' Read-only access to the controller; the Loaded handler uses it to start the search.
    ''' </summary>
    Public ReadOnly Property Controlador As Classe_ProdServ_Ultimas_Movimentacoes
        Get
            Return _Controlador
        End Get
    End Property

#End Region

#Region "Construtor"

    ''' <summary>
    ''' InitializeComponent must run first so the named grid columns exist before Loaded touches
    ''' them. Tela_Pai must not be Nothing, since it is dereferenced at once for the controller and
    ''' the log.
    ''' </summary>
    Public Sub New(Tela_Pai As Tela_ProdServ)

        ' Chamada necessária para o designer.
        InitializeComponent()

        ' Associação da tela pai
        _Tela_Pai = Tela_Pai

        ' Definição do controlador
        _Controlador = _Tela_Pai.Controlador_Produtos.Controlador_Ultimas_Movimentacoes

        ' Titulo_Log from the parent is appended so the navigation log entry identifies which
        ' record the screen was opened for.
        Tela_Pai.Grava_Log("Abriu a tela Ultimas Movimentações - " & Tela_Pai.Titulo_Log, Funcoes_Util_Dados.Tipo_Log.Navegacao)

    End Sub

#End Region

#Region "Ações da tela"

    ''' <summary>
    ''' Click no botão da operação para abrir a movimentação correspondente
    ''' </summary>
    Public Sub Operacao_Click(Sender As Object, e As Botao_Clicado_EventArgs)

        ' The clicked item must be a sp_Prod_Serv_Ultimas_Movimentacoes_Result row; CType throws
        ' an InvalidCastException for any other item type.
        Dim _Linha = CType(e.Item, sp_Prod_Serv_Ultimas_Movimentacoes_Result)

        ' The row's Entrada_Saida text is read as a Tipos_Operacao value. Only Saida takes the
        ' exit branch; every other value falls to the entry branch below.
        If Ex_Enumeradores.Ler_Item(Of Enumerador.Tipos_Operacao, String)(_Linha.Entrada_Saida, True) = Enumerador.Tipos_Operacao.Saida Then
            ' Exit operations are matched on the row's Tipo_Operacao text. Fracionamento,
            ' Inventario and Ordem_Servico only get an informative dialog; every other exit type
            ' opens the exit movement screen.
            Select Case Ex_Enumeradores.Ler_Item(Of Enumerador.Operacao_Saida, String)(_Linha.Tipo_Operacao, False)

                ' Maintenance shipments and sales open the exit screen exactly as the Case Else
                ' branch does.
                Case Enumerador.Operacao_Saida.Envio_Manutencao, Enumerador.Operacao_Saida.Venda

                    ' A fresh exit movement screen is created for each click, so clicking several
                    ' rows opens several screens.
                    Dim Tela As New Tela_Movimento_Saida(False)

                    ' The new screen is attached to the parent's menu under its Movimento section
                    ' with the title "Saídas" before it is detached and loaded.
                    Tela.Configurar(_Tela_Pai.Menu_Pai, _Tela_Pai.Menu_Pai.Movimento, "Saídas", False)

                    ' Desacoplar is called on the parent's menu with the new screen before Editar
                    ' loads the movement into it.
                    _Tela_Pai.Menu_Pai.Desacoplar(Tela, False)

                    ' The row's Ordem identifies which movement Editar opens.
                    Tela.Editar(_Linha.Ordem, True, 0, True)

                Case Enumerador.Operacao_Saida.Fracionamento

                    ' Fractioning has no movement screen to open, so a small modal message is
                    ' shown instead; the lambda moves keyboard focus to the next element in tab
                    ' order.
                    Dialogo.Exibir(Tela_Raiz,
                                   Tela_Em_Si,
                                   "Atenção",
                                   "A operação de Fracionamento não possui sequência para ser exibida.",
                                   Nothing,
                                   Nothing,
                                   False,
                                   "",
                                   Tamanhos_Dialogo_Modal.Pequeno,
                                   Nothing,
                                   Nothing,
                                   Sub() Me.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next)),
                                   "",
                                   TextAlignment.Center,
                                   False,
                                   True,
                                   False)

                ' Stock counts likewise have no sequence to show, so only the message is
                ' displayed.
                Case Enumerador.Operacao_Saida.Inventario

                    Dialogo.Exibir(Tela_Raiz,
                                   Tela_Em_Si,
                                   "Atenção",
                                   "A operação de Contagem de estoque não possui sequência para ser exibida.",
                                   Nothing,
                                   Nothing,
                                   False,
                                   "",
                                   Tamanhos_Dialogo_Modal.Pequeno,
                                   Nothing,
                                   Nothing,
                                   Sub() Me.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next)),
                                   "",
                                   TextAlignment.Center,
                                   False,
                                   True,
                                   False)

                ' Service orders also have no sequence here; the same dialog layout is used with a
                ' different text.
                Case Enumerador.Operacao_Saida.Ordem_Servico

                    Dialogo.Exibir(Tela_Raiz,
                                   Tela_Em_Si,
                                   "Atenção",
                                   "A operação de Ordem de serviço não possui sequência para ser exibida.",
                                   Nothing,
                                   Nothing,
                                   False,
                                   "",
                                   Tamanhos_Dialogo_Modal.Pequeno,
                                   Nothing,
                                   Nothing,
                                   Sub() Me.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next)),
                                   "",
                                   TextAlignment.Center,
                                   False,
                                   True,
                                   False)

                ' Any exit type not listed above opens the exit screen, the same steps as for
                ' sales.
                Case Else

                    Dim Tela As New Tela_Movimento_Saida(False)

                    Tela.Configurar(_Tela_Pai.Menu_Pai, _Tela_Pai.Menu_Pai.Movimento, "Saídas", False)

                    _Tela_Pai.Menu_Pai.Desacoplar(Tela, False)

                    Tela.Editar(_Linha.Ordem, True, 0, True)

            End Select
        Else
            ' Reached for entry rows and for any Entrada_Saida value that does not read as Saida.
            ' Five entry types only show a dialog; all others open the entry movement screen.
            Select Case Ex_Enumeradores.Ler_Item(Of Enumerador.Operacao_Entrada, String)(_Linha.Tipo_Operacao, False)

                ' Initial stock loads have no sequence to display.
                Case Enumerador.Operacao_Entrada.Inicial

                    Dialogo.Exibir(Tela_Raiz,
                                   Tela_Em_Si,
                                   "Atenção",
                                   "A operação de inicialização de estoque não possui sequência para ser exibida.",
                                   Nothing,
                                   Nothing,
                                   False,
                                   "",
                                   Tamanhos_Dialogo_Modal.Pequeno,
                                   Nothing,
                                   Nothing,
                                   Sub() Me.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next)),
                                   "",
                                   TextAlignment.Center,
                                   False,
                                   True,
                                   False)
                ' Fractioning on the entry side gets the same message as on the exit side.
                Case Enumerador.Operacao_Entrada.Fracionamento

                    Dialogo.Exibir(Tela_Raiz,
                                   Tela_Em_Si,
                                   "Atenção",
                                   "A operação de Fracionamento não possui sequência para ser exibida.",
                                   Nothing,
                                   Nothing,
                                   False,
                                   "",
                                   Tamanhos_Dialogo_Modal.Pequeno,
                                   Nothing,
                                   Nothing,
                                   Sub() Me.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next)),
                                   "",
                                   TextAlignment.Center,
                                   False,
                                   True,
                                   False)

                ' Service orders on the entry side also only get the message.
                Case Enumerador.Operacao_Entrada.Ordem_Servico

                    Dialogo.Exibir(Tela_Raiz,
                                   Tela_Em_Si,
                                   "Atenção",
                                   "A operação de Ordem de serviço não possui sequência para ser exibida.",
                                   Nothing,
                                   Nothing,
                                   False,
                                   "",
                                   Tamanhos_Dialogo_Modal.Pequeno,
                                   Nothing,
                                   Nothing,
                                   Sub() Me.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next)),
                                   "",
                                   TextAlignment.Center,
                                   False,
                                   True,
                                   False)

                ' Stock counts on the entry side get the same message as on the exit side.
                Case Enumerador.Operacao_Entrada.Inventario

                    Dialogo.Exibir(Tela_Raiz,
                                   Tela_Em_Si,
                                   "Atenção",
                                   "A operação de Contagem de estoque não possui sequência para ser exibida.",
                                   Nothing,
                                   Nothing,
                                   False,
                                   "",
                                   Tamanhos_Dialogo_Modal.Pequeno,
                                   Nothing,
                                   Nothing,
                                   Sub() Me.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next)),
                                   "",
                                   TextAlignment.Center,
                                   False,
                                   True,
                                   False)

                ' Consigned pre-sales have no sequence to display either.
                Case Enumerador.Operacao_Entrada.Pre_Venda_Consignado

                    Dialogo.Exibir(Tela_Raiz,
                                   Tela_Em_Si,
                                   "Atenção",
                                   "A operação de Pré-Venda de Produtos Consignados não possui sequência para ser exibida.",
                                   Nothing,
                                   Nothing,
                                   False,
                                   "",
                                   Tamanhos_Dialogo_Modal.Pequeno,
                                   Nothing,
                                   Nothing,
                                   Sub() Me.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next)),
                                   "",
                                   TextAlignment.Center,
                                   False,
                                   True,
                                   False)
                ' Every remaining entry type opens an entry movement screen under "Entradas",
                ' configured, detached and loaded with the row's Ordem in the same order as the
                ' exit screen.
                Case Else

                    Dim Tela As New Tela_Movimento_Entrada(False)

                    Tela.Configurar(_Tela_Pai.Menu_Pai, _Tela_Pai.Menu_Pai.Movimento, "Entradas", False)

                    _Tela_Pai.Menu_Pai.Desacoplar(Tela, False)

                    Tela.Editar(_Linha.Ordem, True, 0, True)

            End Select
        End If

    End Sub

#End Region

#Region "Eventos"

    ''' <summary>
    ''' WPF raises Loaded each time the control re-enters the visual tree; the Static flag, kept per
    ''' instance, limits the column setup and the search to the first time.
    ''' </summary>
    Private Sub UC_ProdServ_Ultimas_Movimentacoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Static _Carregado As Boolean

        If _Carregado Then Exit Sub
        _Carregado = True

        ' Colunas específicas para cada tipo
        If _Tela_Pai.Controlador_Produtos.Linha.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Itens_Estoque) Then

            ' Stock items show the color and size columns.
            Cor.Visibility = Windows.Visibility.Visible
            Tamanho.Visibility = Windows.Visibility.Visible

        ElseIf _Tela_Pai.Controlador_Produtos.Linha.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Composicao) Then

            ' For compositions the movement column is titled simply "Quantidade" and the
            ' final-stock, color and size columns are hidden.
            Qtde_Movimentada.Header = "Quantidade"
            Estoque_Final.Visibility = Windows.Visibility.Collapsed
            Cor.Visibility = Windows.Visibility.Collapsed
            Tamanho.Visibility = Windows.Visibility.Collapsed

        Else

            ' Every other product type hides color and size but keeps the final-stock column.
            Cor.Visibility = Windows.Visibility.Collapsed
            Tamanho.Visibility = Windows.Visibility.Collapsed

        End If

        ' Inicializa a espera na pesquisa
        _Espera_Pesquisa = New Espera_Circular

        ' Exibe a espera e pesquisa
        Modulo_Animacoes.Exibir_Tela(_Espera_Pesquisa,
                                     Tela_Raiz,
                                     Tela_Em_Si,
                                     True,
                                     300,
                                     0,
                                     True,
                                     Nothing,
                                     Nothing,
                                     True,
                                     Nothing)

        ' Pesquisa
        Controlador.Pesquisar("")

    End Sub

    ''' <summary>
    ''' Raised by the controller when its search finishes.
    ''' </summary>
    Private Sub _Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles _Controlador.Pesquisa_Concluida

        ' Marking the event handled reports to the controller that this screen processed the
        ' result.
        e.Handled = True

        Me.Dispatcher.BeginInvoke(Sub()

                                  End Sub)

    End Sub

#End Region

#Region "Comandos"

#Region "Voltar"

    ''' <summary>
    ''' Removal is delegated to the parent, which owns this screen's place in its layout.
    ''' </summary>
    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        _Tela_Pai.Remove_Tela_Ultimas_Movimentacoes()

    End Sub

#End Region


    ''' <summary>
    ''' Only Escape is handled; every other key passes through untouched.
    ''' </summary>
    Private Sub UC_ProdServ_Ultimas_Movimentacoes_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        Select Case e.Key
            Case System.Windows.Input.Key.Escape
                ' Setting Handled stops the Escape press from bubbling to the parent, so one press
                ' closes only this screen.
                e.Handled = True

                'Botão Voltar
                B_Voltar_Click()

        End Select
    End Sub

#End Region
End Class
