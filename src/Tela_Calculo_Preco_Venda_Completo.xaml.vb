' Code-behind for a WPF screen that calculates sale prices, with a selections tab and a table tab
' hosted in Slider_Menu. The constructor binds the screen to a lazily created controller, gives
' both tab controls a reference back to this screen, and sets up the search fields from the
' product configuration. A price adjustment runs in a fixed order: Ajustar_Precos shows a circular
' wait overlay and calls the controller. The controller then raises Ajustou_Custos, whose handler
' removes the overlay, shows the outcome and writes logs. The screen also sets docked and undocked
' minimum sizes, handles F1 and Escape, and shows a timed undock balloon on the table tab.
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Funcoes
Imports S9_Classes
Imports S9_Utilitarios_Dados

Partial Public Class Tela_Calculo_Preco_Venda_Completo
    Public Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs = S9_Ambiente.Enumerador.Tela_Origem_Logs.FORMULARIO

#Region "Propriedades"

    Private WithEvents _Controlador As Classe_Calculo_Preco_Venda_Completo

    ''' <summary>
    ''' Creates the controller on first access. Because the constructor reads this property for
    ''' DataContext, the WithEvents field is assigned early, so the Ajustou_Custos handler is
    ''' attached before any adjustment starts.
    ''' </summary>
    Public ReadOnly Property Controlador As Classe_Calculo_Preco_Venda_Completo
        Get
            If Me._Controlador Is Nothing Then Me._Controlador = New Classe_Calculo_Preco_Venda_Completo
            Return Me._Controlador
        End Get
    End Property

    Public ReadOnly Property UC_Selecoes As UC_Calculo_Preco_Venda_Completo_Selecoes
        Get
            ' DirectCast throws InvalidCastException if the tab hosts a control of another type.
            Return DirectCast(Aba_Selecoes.UserControl, UC_Calculo_Preco_Venda_Completo_Selecoes)
        End Get
    End Property

    Public ReadOnly Property UC_Tabela As CompleteSalePriceTable
        Get
            Return DirectCast(Aba_Tabelas.UserControl, CompleteSalePriceTable)
        End Get
    End Property

#End Region

#Region "Construtores"

    Public Sub New()
        ' Essa chamada é exigida pelo designer.
        InitializeComponent()

        'Setando contexto de dados
        Me.DataContext = Me.Controlador

        'Seta a tela pai das seleções            
        Me._UC_Selecoes = Me.Slider_Menu.Retorna_UserControl(Of UC_Calculo_Preco_Venda_Completo_Selecoes)()
        Me._UC_Selecoes.Tela_Pai = Me

        'Seta título das pesquisas e esconde alguma se necessário
        Me._UC_Selecoes.Pesquisa1.Text = S9_Ambiente.Ambiente.Configuracao_Produto.PESQUISA_1
        Me._UC_Selecoes.Pesquisa2.Text = S9_Ambiente.Ambiente.Configuracao_Produto.PESQUISA_2
        Me._UC_Selecoes.Pesquisa3.Text = S9_Ambiente.Ambiente.Configuracao_Produto.PESQUISA_3

        ' The search grid is hidden when none of the three searches is enabled, or when some are
        ' enabled but all three labels are blank after trimming. For example, USAR_PESQUISA2 on
        ' with PESQUISA_2 set to "Cor" keeps the grid visible.
        If S9_Ambiente.Ambiente.Configuracao_Produto.USAR_PESQUISA1 Or S9_Ambiente.Ambiente.Configuracao_Produto.USAR_PESQUISA2 _
            Or S9_Ambiente.Ambiente.Configuracao_Produto.USAR_PESQUISA3 Then
            If S9_Ambiente.Ambiente.Configuracao_Produto.PESQUISA_1.Trim.Length = 0 And _
                S9_Ambiente.Ambiente.Configuracao_Produto.PESQUISA_2.Trim.Length = 0 And _
                S9_Ambiente.Ambiente.Configuracao_Produto.PESQUISA_3.Trim.Length = 0 _
            Then
                Me._UC_Selecoes.Grid_Pesquisas.Visibility = Visibility.Collapsed
            End If
        Else
            Me._UC_Selecoes.Grid_Pesquisas.Visibility = Visibility.Collapsed
        End If

        'Seta a tela pai das tabelas            
        Me._UC_Tabela = Me.Slider_Menu.Retorna_UserControl(Of CompleteSalePriceTable)()
        Me._UC_Tabela.Tela_Pai = Me

    End Sub

#End Region

#Region "Eventos"

    Private ReadOnly _UC_Selecoes As UC_Calculo_Preco_Venda_Completo_Selecoes
    Private ReadOnly _UC_Tabela As CompleteSalePriceTable

    Private Sub Tela_Calculo_Preco_Venda_Completo_Loaded(Sender As Object, E As RoutedEventArgs) Handles Me.Loaded
        ' The Static flag is kept per instance across calls. Loaded can fire again when the
        ' element re-enters the visual tree, and the flag limits the initial focus to the first
        ' load.
        Static p_Ja_Carregada_Tela As Boolean = False

        If p_Ja_Carregada_Tela Then Exit Sub

        p_Ja_Carregada_Tela = True

        Me.UC_Selecoes.Tabela_Destino.Focus()
    End Sub

#End Region

#Region "Métodos"

    Private _Espera_Circular_Tela As Espera_Circular

    Public Sub Insere_Espera_Circular()

        ' Each call replaces the field, so only the most recent overlay can later be removed by
        ' Remove_Espera_Circular.
        Me._Espera_Circular_Tela = New Espera_Circular

        Modulo_Animacoes.Exibir_Tela(Me._Espera_Circular_Tela, Me.Tela_Raiz, Me.Tela_Em_Si,
                                                   True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    Public Sub Remove_Espera_Circular(Optional ByVal Callback_Espera As Animacoes.Opacidade_CallBack = Nothing)

        ' With no pending overlay the call returns at once, so a second removal does nothing.
        If Me._Espera_Circular_Tela Is Nothing Then Exit Sub

        Modulo_Animacoes.Ocultar_Tela(Me._Espera_Circular_Tela, 300, 0, True,
                                                    Callback_Espera, False, Nothing)

        Me._Espera_Circular_Tela = Nothing

    End Sub

    Private Sub _Controlador_Ajustou_Custos(Qtde As Long, Erro As Exception) Handles _Controlador.Ajustou_Custos
        ' BeginInvoke queues the work on the screen's dispatcher, so the UI is touched on its own
        ' thread whichever thread raises the event.
        Me.Dispatcher.BeginInvoke(Sub()

                                      Me.Remove_Espera_Circular()

                                      ' On success, Qtde = 12 shows "12 produto(s) foram
                                      ' atualizados.". The database log is written only when the
                                      ' current branch has Gravar_Log on, while the module log
                                      ' entry is always written.
                                      If Erro Is Nothing Then
                                          Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", Qtde & " produto(s) foram atualizados.",
                                                         Tamanho:=Tamanhos_Dialogo_Modal.Medio, Botao_Fechar:=Me.UC_Tabela.B_Cancelar)
                                          'Grava log
                                          If S9_Ambiente.Ambiente.Filial_Atual.Instancia.Gravar_Log Then
                                              Me.Grava_Log("Ajustou preços", Funcoes_Util_Dados.Tipo_Log.Alteracao, Qtde & " produto(s) foram atualizados.")
                                          End If
                                          S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.GESTOR,
                                                                                S9_Classe_Dados.Util.Log.Enum.Telas.CALCULO_PRECO_VENDA,
                                                                                S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.ALTERACAO,
                                                                                "Alterou preços"
                                                                                )
                                      Else
                                          ' On failure only the exception message is shown and no
                                          ' log is written.
                                          Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", Erro.Message,
                                           Tamanho:=Tamanhos_Dialogo_Modal.Medio, Botao_Fechar:=Me.UC_Tabela.B_Cancelar)
                                      End If
                                  End Sub)
    End Sub

    Private Sub Botoes_Controle_Tela_Antes_Acoplar() Handles Botoes_Controle_Tela.Antes_Acoplar
        ' Larger minimum size while docked; the undocked limits are set in Antes_Desacoplar.
        Me.MinHeight = 730
        Me.MinWidth = 1024
    End Sub

    Private Sub Botoes_Controle_Tela_Antes_Desacoplar() Handles Botoes_Controle_Tela.Antes_Desacoplar
        Me.MinHeight = 532
        Me.MinWidth = 908
    End Sub

    Private Sub Slider_Menu_SelectionChanged() Handles Slider_Menu.SelectionChanged
        Mostra_Balao_Desacoplar()
    End Sub

    Private Sub Botoes_Controle_Tela_Depois_Desacoplar() Handles Botoes_Controle_Tela.Depois_Desacoplar
        Mostra_Balao_Desacoplar(True)
    End Sub

    Private Sub Tela_Calculo_Preco_Venda_Completo_KeyDown(Sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front and released in Case Else, so only F1 and Escape are
        ' consumed by this screen.
        e.Handled = True
        Select Case e.Key
            Case Key.F1
                S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)
            Case Key.Escape
                Me.Botoes_Controle_Tela.Fechar()

            Case Else
                e.Handled = False
        End Select
    End Sub

    Private _Timer_Balao As Timers.Timer

    Private Sub Mostra_Balao_Desacoplar(Optional Desacoplando As Boolean = False)

        Dim Ts As Timers.Timer = Nothing

        ' Disposing the previous timer stops an earlier five-second countdown from hiding a
        ' balloon that is shown now.
        If Me._Timer_Balao IsNot Nothing Then
            Me._Timer_Balao.Dispose()
            Me._Timer_Balao = Nothing
        End If

        ' The balloon only shows on the table tab (index 1), while the screen is not hosted in
        ' a JaltaRioJanela_Host and is not in the middle of undocking.
        If Me.Slider_Menu.SelectedIndex = 1 AndAlso Not TypeOf Me.Janela_Responsavel Is JaltaRioJanela_Host AndAlso
            Not Desacoplando Then
            Visibilidade.SetVisibilidade_Atual(Me.Balao_Desacoplar, Visibility.Visible)
            ' A one-shot 5000 ms timer hides the balloon. Elapsed is raised off the UI thread, so
            ' the hide is sent through the Dispatcher.
            Ts = New Timers.Timer
            AddHandler Ts.Elapsed, Sub()
                                       Dispatcher.BeginInvoke(
                                       Sub()
                                           Visibilidade.SetVisibilidade_Atual(Balao_Desacoplar, Visibility.Collapsed)
                                       End Sub)
                                   End Sub
            Ts.Interval = 5000
            Ts.AutoReset = False
            Me._Timer_Balao = Ts
            Ts.Start()
        Else
            Visibilidade.SetVisibilidade_Atual(Me.Balao_Desacoplar, Visibility.Collapsed)
            If Ts IsNot Nothing Then
                Ts.Stop()
                Ts = Nothing
            End If
        End If

    End Sub

    Protected Friend Sub Ajustar_Precos(Optional Atualiza_Custos As Boolean = False)

        ' The overlay is removed only by the Ajustou_Custos handler, so the controller must raise
        ' that event on both success and error, or the overlay stays visible.
        Me.Insere_Espera_Circular()
        Me.Controlador.Ajustar_Precos(Atualiza_Custos)

    End Sub

    Public Sub Grava_Log(Descricao As String, Tipo As Funcoes_Util_Dados.Tipo_Log, Optional Detalhe As String = "")

        ' When Detalhe is empty, the detail becomes the fixed prefix followed by the filter's
        ' Ordem_Tabela_Preco_Original; otherwise Detalhe is used as given. The adjustment log
        ' passes its own detail, so that order is not recorded there.
        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.GESTOR,
                                      Me.Tela_Enum, Tipo, 0, Descricao, 0, Nothing, If(Detalhe = "", "Ordem tabela desctino: " &
                                        Me.Controlador.Controlador_Filtro.Ordem_Tabela_Preco_Original, Detalhe),
                                      S9_Ambiente.Ambiente.Filial_Atual.Instancia.Ordem)

    End Sub

#End Region

End Class
