' Code-behind for a WPF user control that handles receivables on an information screen. F10 or the
' rebuild button zeroes the receivable totals and then rebuilds the query and tables on a
' background thread through the parent screen's controller. When the rebuild finishes, control
' returns to the UI thread, which focuses the button and starts three panel refreshes without
' waiting for them. Each refresh first moves the in-progress temp values into the normal values
' table. A click in the collection list opens a collection-history screen for the selected
' account.
Imports System.Data.Linq.SqlClient
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Windows
Imports System.Windows.Input
Imports S9_DirtyChecker
Imports JaltaRio_Funcoes
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Recursos
Imports S9_Utilitarios_Dados
Imports JaltaRio_Classe_Dados
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Ambiente
Imports TXTextControl.Tables

Public Class UC_Informacoes_Receber
    Public ReadOnly Property Tela_Pai() As Tela_Informacoes
        Get
            ' The Static local keeps its value between calls, so the visual-tree search runs until
            ' a parent is found and is then cached. While nothing is found, for example before the
            ' control is in the tree, every access searches again.
            Static x_Tela_Pai As Tela_Informacoes = Nothing
            If x_Tela_Pai Is Nothing Then
                x_Tela_Pai = Localiza_Visual_Parent(Of Tela_Informacoes)(Me, Nothing)
            End If
            Return x_Tela_Pai
        End Get
    End Property

#Region "Propriedades Exclusivas"

#End Region

#Region "Construtor"
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
#End Region

#Region "Metodos Exclusivos"
    Private Sub EmCobranca_OnBotao_Clicado(Sender As Object, e As Botao_Clicado_EventArgs)
        ' Clicks on a disabled button are ignored, so no history screen opens.
        If e.Botao.IsEnabled = False Then
            Exit Sub
        End If

        Dim Lancamento_Selecionado As Financeiro_Contas = e.Item

        ' The screen is shown first, and the account's order, type and branch order are assigned
        ' to it afterwards.
        Dim Tela_Historico_Cobranca = New UC_Informacoes_Historico_Cobranca(Nothing)
        Exibir_Tela(Tela_Historico_Cobranca, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, True, Nothing)

        Tela_Historico_Cobranca.Ordem_Conta = Lancamento_Selecionado.Ordem
        Tela_Historico_Cobranca.Tipo_Conta = Lancamento_Selecionado.Tipo_Conta
        Tela_Historico_Cobranca.Ordem_Filial_Conta = Lancamento_Selecionado.Ordem_Filial

        ' When the history screen closes, focus goes back to the button that opened it.
        AddHandler Tela_Historico_Cobranca.Fechou_Tela, Sub() e.Botao.Focus()
    End Sub

    Private Sub Button_Remontar_Click() Handles Button_Remontar.Click
        ' Totals are zeroed before the rebuild begins, because the rebuild itself runs
        ' asynchronously and this call returns at once.
        Tela_Pai.Controlador.Zerar_Valores_Quadros_Receber()

        Remontar_Pesquisa()
    End Sub

    <DebuggerStepThrough>
    Private Async Sub Atualizar_Quadros_Total_Geral()
        Dim Thread_ID As Integer = -1

        ' As an Async Sub, this returns to its caller at the first Await, and the controller work
        ' runs on a thread-pool thread.
        Await Task.Run(Sub()
                           Thread_ID = Thread.CurrentThread.ManagedThreadId


                           With Tela_Pai().Controlador

                               ' All three panel refreshes repeat this move before computing their
                               ' own panel.
                               .Mover_Variaveis_Temp_Para_Normal(.Tabela_Temp_Receber_Valores_Tela_Em_Andamento, .Tabela_Receber_Valores_Tela)

                               .Atualizar_Quadro_Total_Geral_Receber(Ambiente.Usuario_Atual.Instancia)

                           End With

                       End Sub)
    End Sub

    <DebuggerStepThrough>
    Private Async Sub Atualizar_Quadros_Totais_Situacoes()
        Dim Thread_ID As Integer = -1

        Await Task.Run(Sub()
                           Thread_ID = Thread.CurrentThread.ManagedThreadId


                           With Tela_Pai().Controlador

                               .Mover_Variaveis_Temp_Para_Normal(.Tabela_Temp_Receber_Valores_Tela_Em_Andamento, .Tabela_Receber_Valores_Tela)

                               .Atualizar_Quadro_Totais_Situacoes_Receber(Ambiente.Usuario_Atual.Instancia)

                           End With

                       End Sub)
    End Sub

    <DebuggerStepThrough>
    Private Async Sub Atualizar_Quadros_Recebidas_Receber()
        Dim Thread_ID As Integer = -1

        Await Task.Run(Sub()
                           Thread_ID = Thread.CurrentThread.ManagedThreadId


                           With Tela_Pai().Controlador

                               .Mover_Variaveis_Temp_Para_Normal(.Tabela_Temp_Receber_Valores_Tela_Em_Andamento, .Tabela_Receber_Valores_Tela)

                               .Atualizar_Quadro_Recebidas_Receber(Ambiente.Usuario_Atual.Instancia)

                           End With

                       End Sub)
    End Sub

    ''' <summary>
    ''' The three refreshes start without being awaited, so they can run at the same time and finish
    ''' in any order.
    ''' </summary>
    Private Sub Atualizar_Quadros()
        Atualizar_Quadros_Total_Geral()
        Atualizar_Quadros_Totais_Situacoes()
        Atualizar_Quadros_Recebidas_Receber()
    End Sub

    <DebuggerStepThrough>
    Private Async Sub Remontar_Pesquisa()
        Dim Thread_ID As Integer = -1


        Await Task.Run(Sub()
                           Thread_ID = Thread.CurrentThread.ManagedThreadId


                           With Tela_Pai().Controlador

                               ' The steps run in order: move the temp values, build the select,
                               ' build the tables, then build the situation tables.
                               .Mover_Variaveis_Temp_Para_Normal(.Tabela_Temp_Receber_Valores_Tela_Em_Andamento, .Tabela_Receber_Valores_Tela)

                               .Montar_Select_Receber()

                               .Montar_Tabelas()

                               .Tabelas_Situacao_Receber()

                           End With

                           ' Focus and the panel refresh touch UI objects, so they are marshalled
                           ' to the UI thread. Invoke blocks the worker until they are done.
                           Dispatcher.Invoke(Sub()
                                                 Button_Remontar.Focus()
                                                 Atualizar_Quadros()
                                             End Sub)

                       End Sub)
    End Sub

#End Region

#Region "Subs e Funcoes"
    Private Sub UC_Informacoes_Receber_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' WPF reports F10 as a system key, so it is read from SystemKey. Marking it handled stops
        ' it from going further up the route.
        If e.SystemKey = Key.F10 Then
            e.Handled = True
            Button_Remontar.Focus()
            Button_Remontar_Click()
        End If
    End Sub

    Private Sub Filial_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Filial_Busca.Clicou_Lupa
        ' Opens the branch search titled "Filiais - Busca", passing the search box and its current
        ' text.
        Tela_Pai.Controlador.Detalhe_Filial_Receber.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Filiais - Busca", Filial_Busca,
                                                          Nothing, Filial_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                                          New Thickness(), Nothing, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

#End Region


End Class
