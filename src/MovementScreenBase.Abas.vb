' Switches between the movement screen's tabs and runs its tab and menu animations. Aumentar_Aba
' widens one of five host grids by animating its width and opacity and passes the other four to
' Diminuir_Aba. For the financial tab it first fills the payment control from the current movement
' row through Prepara_Aba_Financeiro. The Exibir_/Ocultar_ methods point a named storyboard
' resource at a given element and start it, and Anima_Altura_Menu_Superior grows or collapses the
' top strip, keeping its last height in _Altura_Anterior_Faixa_Grande. The remaining handlers open
' the documents screen, start the checkout routine and guard the sequence box, whose lost-focus
' handler sends a changed number to Editar.
Imports S9_Classes
Imports JaltaRio_Classe_Dados
Imports System.Linq
Imports System.Windows
Imports System.Xaml
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports S9_Ambiente
Imports S9_Utilitarios_Dados
Imports S9_Recursos.S9_FontesV2
Imports S9_Funcoes.Funcoes
Imports S9_Classes.S9_Classe_Estatica
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports S9_Funcoes
Imports JaltaRioControls
Imports JaltaRioControls.Utilidades

Imports TXTextControl
Imports System.Math
Imports System.Windows.Forms.Integration
Imports S9_Classe_Dados.S9_StoredProcedures
Imports S9_Classe_Dados.Util.Log
Imports S9_Funcoes.Animacoes
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Export.Pdf.Section
Imports GrapeCity.ActiveReports.Export.Text.Section
Imports TelasSimuladorDesconto
Imports S9_Classes.Classe_Documentos_Filtros
Imports S9_Funcoes.Select_Parameters
Imports Xceed.Wpf.DataGrid
Imports System.Drawing.Printing
Imports S9_Classe_Dados.S9_Multi_dbContext
Imports S9_Utilitarios_Dados.Funcoes
Imports S9_Classe_Dados.Util_Base_Dados
Imports S9_Classe_Dados.Util_Log_Generico
Imports S9_Classe_Dados.Util.Log.Enum
Imports S9_Funcoes.S9_Classe_Kits
Imports S9_Funcoes.Importacao_Xml_Estoque_Alteracao
Imports S9_Utilitarios_Dados.Base_Dados


Partial Public MustInherit Class MovementScreenBase
    Inherits JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Holds the storyboard of the tab switch in progress, so that a second Aumentar_Aba call can
    ''' jump it to its end with SkipToFill; it is assigned just before Begin.
    ''' </summary>
    Private _Storyboard_Tamanho As Storyboard

    ''' <summary>
    ''' Only one tab switch runs at a time. While _Animacao_Tamanho is set, a new call is not
    ''' queued. It only ends the running animation at once, and the requested tab is not opened by
    ''' that call.
    ''' </summary>
    Public Sub Aumentar_Aba(Aba As Abas_Movimento, Optional Rapido As Boolean = False)
        ' A null _Animacao_Tamanho is the only way into the switch. It is assigned further down,
        ' so every later call takes the Else branch until the field is cleared again.
        If _Animacao_Tamanho Is Nothing Then
            ' When the validation fails, _Aba_Atual, the grids and the Z-order are all left as
            ' they were.
            If Not Validar_Troca_Aba(Aba) Then Exit Sub
            If Aba = Abas_Movimento.Prod_Serv Then
                ' Resets the product list to its first entry before the product tab is shown.
                Me._UC_Movimento_Prod_Serv.Lista_Itens.SelectedIndex = 0
            End If
            ' _Aba_Atual changes before the Select Case, so an enum value outside the five cases
            ' still updates it, even though Case Else then exits with no animation.
            _Aba_Atual = Aba
            Dim Grid_Aumentar As Grid,
                Grid_Exibir As Border

            Dim StackPanel As StackPanel
            ' Each case picks the host grid to widen, the border whose width is taken from the
            ' target width and the header panel to raise, then hands the other four host grids to
            ' Diminuir_Aba.
            Select Case Aba
                Case Abas_Movimento.Prod_Serv
                    Grid_Aumentar = Grid_Host_ProdServ
                    Grid_Exibir = Border_ProdServ
                    StackPanel = StackPanel_ProdServ
                    Diminuir_Aba(Grid_Host_Frete)
                    Diminuir_Aba(Grid_Host_Devolucao)
                    Diminuir_Aba(Grid_Host_Entrega)
                    Diminuir_Aba(Grid_Host_Recebimento_Pagamento)
                Case Abas_Movimento.Recebimento
                    ' Runs before the grid widens, so the payment control already holds the
                    ' current row's values when it appears.
                    Prepara_Aba_Financeiro()

                    Grid_Aumentar = Grid_Host_Recebimento_Pagamento
                    Grid_Exibir = Border_Recebimento_Pagamento
                    StackPanel = StackPanel_Recebimento_Pagamento
                    Diminuir_Aba(Grid_Host_Frete)
                    Diminuir_Aba(Grid_Host_Devolucao)
                    Diminuir_Aba(Grid_Host_ProdServ)
                    Diminuir_Aba(Grid_Host_Entrega)

                Case Abas_Movimento.Entrega
                    Grid_Aumentar = Grid_Host_Entrega
                    Grid_Exibir = Border_Entrega
                    StackPanel = StackPanel_Entrega
                    Diminuir_Aba(Grid_Host_Frete)
                    Diminuir_Aba(Grid_Host_Devolucao)
                    Diminuir_Aba(Grid_Host_ProdServ)
                    Diminuir_Aba(Grid_Host_Recebimento_Pagamento)

                Case Abas_Movimento.Devolucao
                    Grid_Aumentar = Grid_Host_Devolucao
                    Grid_Exibir = Border_Devolucao
                    StackPanel = StackPanel_Devolucao
                    ' The simplified exchange control is built lazily, only on the first visit to
                    ' the return tab.
                    If _UC_Troca_Simplificada Is Nothing Then
                        Cria_UC_Troca_Simplificada()
                    End If
                    Diminuir_Aba(Grid_Host_Frete)
                    Diminuir_Aba(Grid_Host_Entrega)
                    Diminuir_Aba(Grid_Host_ProdServ)
                    Diminuir_Aba(Grid_Host_Recebimento_Pagamento)
                Case Abas_Movimento.Frete
                    Grid_Aumentar = Grid_Host_Frete
                    Grid_Exibir = Border_Frete
                    StackPanel = StackPanel_Frete
                    Diminuir_Aba(Grid_Host_Entrega)
                    Diminuir_Aba(Grid_Host_ProdServ)
                    Diminuir_Aba(Grid_Host_Devolucao)
                    Diminuir_Aba(Grid_Host_Recebimento_Pagamento)
                Case Else
                    Exit Sub
            End Select
            ' The header panel gets Z 10 and the widened grid gets Z 100, which draws the grid
            ' above siblings with a lower Z-index while it grows.
            Panel.SetZIndex(StackPanel, 10)
            Panel.SetZIndex(Grid_Aumentar, 100)
            Grid_Aumentar.IsEnabled = True
            _Animacao_Tamanho = New DoubleAnimation
            Dim Animacao_Opacidade As New DoubleAnimation
            ' The target width is the host's actual width minus the border's. For example, a host
            ' of 1200 and a border of 200 give 1000. Both values are read at call time.
            _Animacao_Tamanho.To = Grid_Host.ActualWidth - Grid_Exibir.ActualWidth
            Animacao_Opacidade.To = 1
            ' Rapido cuts both animations from 300 ms to 50 ms so they still finish together.
            If Rapido = True Then
                _Animacao_Tamanho.Duration = TimeSpan.FromMilliseconds(50)
                Animacao_Opacidade.Duration = TimeSpan.FromMilliseconds(50)
            Else
                _Animacao_Tamanho.Duration = TimeSpan.FromMilliseconds(300)
                Animacao_Opacidade.Duration = TimeSpan.FromMilliseconds(300)
            End If
            Dim storyboard As New Storyboard
            Storyboard.SetTarget(_Animacao_Tamanho, Grid_Aumentar)
            Storyboard.SetTargetProperty(_Animacao_Tamanho, New PropertyPath("Width"))
            Storyboard.SetTarget(Animacao_Opacidade, Grid_Aumentar)
            Storyboard.SetTargetProperty(Animacao_Opacidade, New PropertyPath("Opacity"))
            storyboard.Children.Add(_Animacao_Tamanho)
            storyboard.Children.Add(Animacao_Opacidade)

            ' Duplo_Click_Animacao_Completed runs once both child animations have finished.
            AddHandler storyboard.Completed, AddressOf Duplo_Click_Animacao_Completed
            _Storyboard_Tamanho = storyboard
            ' Begin with isControllable True is what lets SkipToFill(Me) further down act on this
            ' storyboard; an uncontrollable storyboard ignores those interactive calls.
            storyboard.Begin(Me, True)
        Else
            ' Jumps the running switch to its final width and opacity. The Aba passed to this call
            ' is discarded.
            If _Storyboard_Tamanho IsNot Nothing Then _Storyboard_Tamanho.SkipToFill(Me)
        End If
    End Sub

    ''' <summary>
    ''' Overridable, so derived screens can change how the payment tab is prepared before
    ''' Aumentar_Aba shows it.
    ''' </summary>
    Protected Overridable Sub Prepara_Aba_Financeiro()
        ' The payment fields are editable only when the row has neither been posted nor un-posted
        ' financially.
        _UC_Recebimento_Pagamento.Campos_Habilitados = Not (Me.Controlador_Movimento.Linha.Efetivado_Financeiro Or Me.Controlador_Movimento.Linha.Desefetivado_Financeiro)

        ' Every single-element array test below is just an equality check of the row's
        ' Tipo_Operacao against this cheque-return code.
        Dim Operacao_Aceita_Cheque As String = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Entrada.Devolucao_de_Cheques)

        Dim Troca_Simplificada As Boolean = False

        ' For a cheque-return operation the cash, cheque, card and customer-credit tabs are
        ' disabled; any other operation enables all four.
        _UC_Recebimento_Pagamento.Aba_Dinheiro.IsEnabled = Not {Operacao_Aceita_Cheque}.Contains(Me.Controlador_Movimento.Linha.Tipo_Operacao)
        _UC_Recebimento_Pagamento.Aba_Cheques.IsEnabled = Not {Operacao_Aceita_Cheque}.Contains(Me.Controlador_Movimento.Linha.Tipo_Operacao)
        _UC_Recebimento_Pagamento.Aba_Cartoes.IsEnabled = Not {Operacao_Aceita_Cheque}.Contains(Me.Controlador_Movimento.Linha.Tipo_Operacao)
        _UC_Recebimento_Pagamento.Aba_Credito_Cliente.IsEnabled = Not {Operacao_Aceita_Cheque}.Contains(Me.Controlador_Movimento.Linha.Tipo_Operacao)
        ' Troca_Simplificada is True exactly when the operation is a cheque return. It is pushed
        ' into the installment controller and each of its account forms below.
        Troca_Simplificada = {Operacao_Aceita_Cheque}.Contains(Me.Controlador_Movimento.Linha.Tipo_Operacao)

        ' Casts the installment tab's control to InstallmentScreen; the cast throws
        ' InvalidCastException if another control type is hosted there.
        CType(_UC_Recebimento_Pagamento.Aba_Parcelamento.UserControl, InstallmentScreen).Conta_Prevista.IsEnabled = Not {Operacao_Aceita_Cheque}.Contains(Me.Controlador_Movimento.Linha.Tipo_Operacao)
        _UC_Recebimento_Pagamento.Controlador.Controlador_Parcelamento.Conta_Prevista = Troca_Simplificada
        ' The cast to Classe_Formas_Recebimento_Pagamento_Parcela_v2 likewise throws if the
        ' controller is of another type.
        For Each Item_Lista_Forma_Recebimento_Pagamento_Parcela In CType(_UC_Recebimento_Pagamento.Controlador.Controlador_Parcelamento, Classe_Formas_Recebimento_Pagamento_Parcela_v2).Lista_Formas_Contas
            Item_Lista_Forma_Recebimento_Pagamento_Parcela.Conta_Prevista = Troca_Simplificada
        Next
        Dim Item_Lista_Informacoes_Contas As Informacoes_Contas_Recebimento_Pagamento
        ' The first existing entry is reused and the list is cleared, so afterwards the list
        ' always holds exactly one entry with the values set below.
        If _UC_Recebimento_Pagamento.Controlador.Lista_Informacoes_Contas.Count = 0 Then
            Item_Lista_Informacoes_Contas = New Informacoes_Contas_Recebimento_Pagamento
        Else
            Item_Lista_Informacoes_Contas = _UC_Recebimento_Pagamento.Controlador.Lista_Informacoes_Contas.FirstOrDefault
            _UC_Recebimento_Pagamento.Controlador.Lista_Informacoes_Contas.Clear()
        End If
        Item_Lista_Informacoes_Contas.Valor_Conta = Me.Controlador_Movimento.Linha.Preco_Final_Somado
        ' The retention is the sum of four taxes, for example COFINS 3.00 + PIS 0.65 + CSLL 1.00 +
        ' IR 1.50 = 6.15.
        Item_Lista_Informacoes_Contas.Valor_Retencao = Me.Controlador_Movimento.Linha.Retencao_COFINS +
                                                       Me.Controlador_Movimento.Linha.Retencao_PIS +
                                                       Me.Controlador_Movimento.Linha.Retencao_CSLL +
                                                       Me.Controlador_Movimento.Linha.IR_Valor
        Item_Lista_Informacoes_Contas.Ordem_Cli_For = Me.Controlador_Movimento.Linha.Ordem_Cli_For
        _UC_Recebimento_Pagamento.Controlador.Lista_Informacoes_Contas.Add(Item_Lista_Informacoes_Contas)

        ' The menu selection moves only when fields are editable. A cheque return opens index 1,
        ' and any other operation opens the first available item.
        If _UC_Recebimento_Pagamento.Campos_Habilitados = True Then
            If Me.Controlador_Movimento.Linha.Tipo_Operacao = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Entrada.Devolucao_de_Cheques) Then
                _UC_Recebimento_Pagamento.Slider_Menu.SelectedIndex = 1
            Else
                _UC_Recebimento_Pagamento.Slider_Menu.Seleciona_Primeiro_Disponivel()
            End If
        End If

        ' Keeps the payment controller's customer/supplier detail in step with the Ordem of the
        ' customer/supplier controller's current line.
        If Me.Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento.Detalhe_Cli_For.Valor_Salvar <> Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem Then
            Me.Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento.Detalhe_Cli_For.Valor_Salvar = Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem
        End If

    End Sub

    Protected Sub Exibir_Aba_VEF_Aberto(Alvo As FrameworkElement)

        ' FindResource throws if the key is not found. The same steps repeat in each
        ' Exibir_/Ocultar_ method below, differing only in the resource key.
        Dim storyBoard As Storyboard = Me.FindResource("Exibir_Aba_VEF_Aberto")

        ' Points every child timeline at Alvo, replacing whatever target it had before.
        For Each Timeline As Timeline In storyBoard.Children
            Storyboard.SetTarget(Timeline, Alvo)
        Next

        ' Begin with no containing object relies on the targets set just above.
        storyBoard.Begin()


    End Sub

    Protected Sub Exibir_Aba_VEF_Concluido(Alvo As FrameworkElement)

        Dim storyBoard As Storyboard = Me.FindResource("Exibir_Aba_VEF_Concluido")

        For Each Timeline As Timeline In storyBoard.Children
            Storyboard.SetTarget(Timeline, Alvo)
        Next

        storyBoard.Begin()

    End Sub

    Protected Sub Exibir_Aba_VEF_Cancelado(Alvo As FrameworkElement)

        Dim storyBoard As Storyboard = Me.FindResource("Exibir_Aba_VEF_Cancelado")

        For Each Timeline As Timeline In storyBoard.Children
            Storyboard.SetTarget(Timeline, Alvo)
        Next

        storyBoard.Begin()

    End Sub

    Protected Sub Exibir_Aba_Expedicao_Aberto(Alvo As FrameworkElement)

        Dim storyBoard As Storyboard = Me.FindResource("Exibir_Aba_Expedicao_Aberto")

        For Each Timeline As Timeline In storyBoard.Children
            Storyboard.SetTarget(Timeline, Alvo)
        Next

        storyBoard.Begin()


    End Sub

    Protected Sub Exibir_Aba_Expedicao_Concluido(Alvo As FrameworkElement)

        ' Loads the resource keyed Exibir_Aba_Expedicao_Conferido, not one ending in Concluido.
        Dim storyBoard As Storyboard = Me.FindResource("Exibir_Aba_Expedicao_Conferido")

        For Each Timeline As Timeline In storyBoard.Children
            Storyboard.SetTarget(Timeline, Alvo)
        Next

        storyBoard.Begin()


    End Sub

    Protected Sub Exibir_Aba_Efetivacao(Alvo As FrameworkElement)

        Dim storyBoard As Storyboard = Me.FindResource("Exibir_Aba_Efetivacao")

        For Each Timeline As Timeline In storyBoard.Children
            Storyboard.SetTarget(Timeline, Alvo)
        Next

        storyBoard.Begin()

    End Sub

    Protected Sub Exibir_Aba_Desefetivacao(Alvo As FrameworkElement)

        Dim storyBoard As Storyboard = Me.FindResource("Exibir_Aba_Desefetivacao")

        For Each Timeline As Timeline In storyBoard.Children
            Storyboard.SetTarget(Timeline, Alvo)
        Next

        storyBoard.Begin()

    End Sub

    Private Sub Ocultar_Aba_Efetivacao(Alvo As FrameworkElement)

        Dim storyBoard As Storyboard = Me.FindResource("Ocultar_Aba_Efetivacao")

        For Each Timeline As Timeline In storyBoard.Children
            Storyboard.SetTarget(Timeline, Alvo)
        Next

        storyBoard.Begin()

    End Sub

    Private Sub Exibir_Aba_Servico_Concluido(Alvo As FrameworkElement)

        Dim storyBoard As Storyboard = Me.FindResource("Exibir_Aba_Servico_Concluido")

        For Each Timeline As Timeline In storyBoard.Children
            Storyboard.SetTarget(Timeline, Alvo)
        Next

        storyBoard.Begin()

    End Sub

    ''' <summary>
    ''' Grid_Aumentar's height and opacity move together, and Grid_Ocultar's opacity moves the
    ''' opposite way, all over 200 ms.
    ''' </summary>
    Public Sub Anima_Altura_Menu_Superior(Aumentar As Boolean, Grid_Aumentar As Grid, Grid_Ocultar As Grid)
        Dim storyboard As New Storyboard
        Dim Animacao_Opacidade_Ocultar As New DoubleAnimation
        Dim Animacao_Opacidade_Aumentar As New DoubleAnimation
        Dim Animacao_Altura As New DoubleAnimation
        Animacao_Opacidade_Ocultar.Duration = TimeSpan.FromMilliseconds(200)
        Animacao_Opacidade_Aumentar.Duration = TimeSpan.FromMilliseconds(200)
        Animacao_Altura.Duration = TimeSpan.FromMilliseconds(200)

        ' Expanding first hides both detail panels, then grows the strip from 0.
        If Aumentar = True Then
            Me.Exibir_Detalhes_Cli_For = False
            Me.Exibir_Detalhes_Operacao = False
            Animacao_Opacidade_Ocultar.To = 0
            Animacao_Opacidade_Aumentar.To = 1
            Animacao_Altura.From = 0
            ' Uses the height saved at the last collapse. If the strip was collapsed at 180, it
            ' grows back to 180; if it was never collapsed, the saved value is 0 and
            ' Grid_Aumentar.Height is used instead.
            Animacao_Altura.To = If(_Altura_Anterior_Faixa_Grande <> 0, _Altura_Anterior_Faixa_Grande, Grid_Aumentar.Height)

        Else
            ' Saves the height before animating to 0, so the next expand can restore it.
            _Altura_Anterior_Faixa_Grande = Grid_Aumentar.Height
            Animacao_Opacidade_Ocultar.To = 1
            Animacao_Opacidade_Aumentar.To = 0
            Animacao_Altura.To = 0

        End If

        Storyboard.SetTarget(Animacao_Opacidade_Ocultar, Grid_Ocultar)
        Storyboard.SetTargetProperty(Animacao_Opacidade_Ocultar, New PropertyPath("Opacity"))


        Storyboard.SetTarget(Animacao_Opacidade_Aumentar, Grid_Aumentar)
        Storyboard.SetTargetProperty(Animacao_Opacidade_Aumentar, New PropertyPath("Opacity"))


        Storyboard.SetTarget(Animacao_Altura, Grid_Aumentar)
        Storyboard.SetTargetProperty(Animacao_Altura, New PropertyPath("Height"))

        storyboard.Children.Add(Animacao_Opacidade_Ocultar)
        storyboard.Children.Add(Animacao_Opacidade_Aumentar)
        storyboard.Children.Add(Animacao_Altura)

        AddHandler storyboard.Completed, AddressOf ResetTopMenuAnimationHandler
        ' The flag is raised before Begin; ResetTopMenuAnimationHandler is attached to Completed
        ' just above.
        Animando_Menu_Superior = True
        storyboard.Begin()
    End Sub

    Protected Sub B_Importar_Itens_Click()
        Try
            ' Any exception from the import is shown as a dialog with its message and does not
            ' propagate.
            Importar_Itens()
        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message)
        End Try
    End Sub

    Private Sub B_Documentos_MouseUp() Handles B_Documentos.Click

        ' Documents need a movement that already exists; an unsaved new row stops here with a
        ' message.
        If Me.Controlador_Movimento.Linha_Nova = True Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " + _Controlador_Movimento.Entrada_Saida + ".", Me.Retorna_Objeto_Foco_Aba_Atual)
            Exit Sub
        End If

        If S9_Ambiente.Ambiente.Banco_Dados.Base_OffLine = True Then
            Exibir_Dialogo("Atenção", "Não será possível cadastrar Documentos quando estiver em modo offline.", Me.Retorna_Objeto_Foco_Aba_Atual)
            Exit Sub
        End If
        Dim Tela_Documentos As DocumentRegistrationScreen = Me.Instanciar_Tela_Documentos
        Tela_Documentos.Controlador = New Classe_Documentos
        Tela_Documentos.Controlador.Controlador_Filtro = New Classe_Documentos_Filtros
        ' The Fechou_Tela handler is empty, so closing the documents screen triggers nothing here.
        AddHandler Tela_Documentos.Fechou_Tela, Sub()
                                                End Sub
        ' Filters the documents screen to this movement's Ordem.
        Tela_Documentos.Controlador.Controlador_Filtro.Ordem_Movimento = Me.Controlador_Movimento.Linha.Ordem
        Tela_Documentos.Exibir_Sem_Tela_Busca(Me.Tela_Raiz, Me.Tela_Em_Si, JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Window)(Me, Nothing), True, Me.Menu_Pai)
        Me.Grava_Log_V2(S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Tela, "Abriu Tela de Documentos")
    End Sub

    Private Sub TextBlock_Seq_Geral_PreviewMouseDown(sender As Object, e As RoutedEventArgs) Handles TextBlock_Seq_Geral.PreviewMouseDown
        ' A click on the label moves focus to the display block and is consumed.
        TextBlockExibicao_Sequencia.Focus()
        e.Handled = True
    End Sub

    Private Sub TextBox_Sequencia_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles TextBox_Sequencia.PreviewKeyDown
        ' Spaces are blocked, since the box only accepts a sequence number.
        If e.Key = Key.Space Then e.Handled = True
    End Sub

    Private Sub TextBox_Sequencia_Preview_MouseDown(sender As Object, e As RoutedEventArgs) Handles TextBox_Sequencia.PreviewMouseDown
        ' Mouse presses are swallowed, so a click does not put focus or the caret into the box.
        e.Handled = True
    End Sub

    Protected Overridable Sub Inicia_Rotina_Checkout_Movimento()
        ' An Ordem_Funcionario_Checkout of 0 means no employee holds the movement, so there is
        ' nothing to do.
        If Me.Controlador_Movimento.Linha.Ordem_Funcionario_Checkout = 0 Then Exit Sub

        ' If the current user already holds it, the movement is released without unlocking and a
        ' new line replaces it. Otherwise the employee queue screen opens, and AddNewLine runs
        ' when that screen closes.
        If Me.Controlador_Movimento.Linha.Ordem_Funcionario_Checkout = S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Ordem Then
            Exibir_Dialogo("Atenção", "Você ja abriu esta " + _Controlador_Movimento.Entrada_Saida_Minusculo + " em outro computador.")
            _Controlador_Movimento.Controlador_Checkout.Libera_Movimento = False
            _Controlador_Movimento.Nova_Linha()
        Else
            Dim Tela_Fila_De_Funcionarios As Tela_Fila_De_Funcionarios = Me.Instancia_Tela_Fila_De_Funcionarios(_Controlador_Movimento)
            Modulo_Animacoes.Exibir_Tela(Tela_Fila_De_Funcionarios, Me.Tela_Raiz, Me.Tela_Em_Si)
            AddHandler Tela_Fila_De_Funcionarios.Fechou_Tela, AddressOf AddNewLine
        End If
    End Sub

    Private Sub TextBox_Sequencia_LostFocus(sender As Object, e As RoutedEventArgs) Handles TextBox_Sequencia.LostFocus
        ' An empty box is refilled with the row's sequence, which then parses and equals the row,
        ' so the method exits without editing.
        If String.IsNullOrEmpty(TextBox_Sequencia.Text) Then TextBox_Sequencia.Text = CStr(Me.Controlador_Movimento.Linha.Sequencia)
        If String.IsNullOrEmpty(TextBox_Sequencia.Text) = False Then
            Dim Sequencia_Digitada As Integer
            ' Text that is not an integer is replaced by the row's sequence; for a row at 57,
            ' typing "abc" restores "57".
            If Not Integer.TryParse(TextBox_Sequencia.Text, Sequencia_Digitada) Then
                TextBox_Sequencia.Text = CStr(Me.Controlador_Movimento.Linha.Sequencia)
                Exit Sub
            End If
            ' The same number does nothing, so only a change, such as 57 becoming 58, reaches
            ' Editar.
            If Sequencia_Digitada = Me.Controlador_Movimento.Linha.Sequencia Then Exit Sub
        End If
        Me.Editar(TextBox_Sequencia.Text, True, TextBox_Sequencia.Text, False)
    End Sub

    Private Sub TextBox_Sequencia_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles TextBox_Sequencia.PreviewTextInput
        ' Only the first character of the input is checked, and it is rejected when
        ' Verifica_Tecla_Integer returns an empty string.
        If Verifica_Tecla_Integer(CChar(e.Text)) = "" Then e.Handled = True
    End Sub

    Private Sub TextBox_Sequencia_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBox_Sequencia.KeyDown
        If e.Key = Key.Enter Then
            e.Handled = True
            ' Enter moves focus onward, which raises LostFocus and runs the sequence check above.
            TextBox_Sequencia.MoveFocus(New System.Windows.Input.TraversalRequest(FocusNavigationDirection.[Next]))
        ElseIf e.Key = Key.Escape Then
            e.Handled = True
            ' Escape undoes the last edit in the box instead of reloading the row's value.
            TextBox_Sequencia.Undo()
        End If

    End Sub

End Class
