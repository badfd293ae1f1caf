' A WPF user control for searching bank account entries: the user sets filters, runs the search
' through a controller and hands the resulting collection back to its host. The controller is the
' DataContext and performs the search. Its Pesquisa_Concluida event hides the circular wait
' indicator and, on an empty result, shows a notice. The host gets the result through
' Concluiu_Pesquisa and learns of closing through Fechou_Tela, and the two Grid references it
' supplies are where dialogs and the wait indicator are displayed.
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Ambiente
Imports S9_Excecao
Imports JaltaRio_Funcoes
Imports S9_Utilitarios_Dados
Imports JaltaRioControls
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Funcoes.Funcoes
Imports S9_Funcoes.Formatacao
Imports S9_Funcoes


Public Class BankEntrySearchControl
    Private WithEvents _Controlador As Classe_Financeiro_Busca_Lancamentos_Bancarios
    ''' <summary>
    ''' Replaced on every search click; the lambdas read the field when they run, so they always
    ''' hide the indicator most recently shown.
    ''' </summary>
    Dim Espera_Circular As New Espera_Circular
    Public Delegate Sub CallBack()
    Event Concluiu_Pesquisa(ByVal Parcelas As ObservableCollection(Of View_Financeiro_Contas_Bancarias_Lancamentos))
    Event Fechou_Tela()

    Private _Tela_Raiz_Pai As Grid
    Private _Tela_Em_Si_Pai As Grid
    Private _Fechar_Automatico As Boolean
    Private _Apenas_Nao_Identificados As Boolean
    Public ReadOnly Property Controlador As Classe_Financeiro_Busca_Lancamentos_Bancarios
        Get
            Return _Controlador
        End Get
    End Property
    ReadOnly Property Tela_Raiz_Pai As Grid
        Get
            Return _Tela_Raiz_Pai
        End Get
    End Property
    ReadOnly Property Tela_Em_Si_Pai As Grid
        Get
            Return _Tela_Em_Si_Pai
        End Get
    End Property
    ''' <summary>
    ''' By default the control closes itself and searches only unidentified entries. The handler
    ''' attached here runs after every completed search: an empty result fades the indicator out in
    ''' 100 ms and then shows the notice, while any other result fades it out in 300 ms.
    ''' </summary>
    Sub New(Optional Fechar_Tela_Automaticamente As Boolean = True, Optional Tela_Raiz_Pai As Grid = Nothing, Optional Tela_Em_Si_Pai As Grid = Nothing, Optional Apenas_Nao_Identificados As Boolean = True)
        InitializeComponent()
        _Controlador = New Classe_Financeiro_Busca_Lancamentos_Bancarios
        _Tela_Raiz_Pai = Tela_Raiz_Pai
        _Tela_Em_Si_Pai = Tela_Em_Si_Pai
        _Apenas_Nao_Identificados = Apenas_Nao_Identificados
        _Fechar_Automatico = Fechar_Tela_Automaticamente
        AddHandler Controlador.Pesquisa_Concluida, Sub(Parcelas As ObservableCollection(Of View_Financeiro_Contas_Bancarias_Lancamentos))
                                                       If Parcelas.Count = 0 Then
                                                           Modulo_Animacoes.Ocultar_Tela(Espera_Circular, 100, 0, True,
                                                                                         Sub()
                                                                                             Dialogo.Exibir(_Tela_Raiz_Pai, _Tela_Em_Si_Pai, "Atenção", "Nenhum registro encontrado.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno_Automatico, Nothing, B_Busca, Nothing, "", TextAlignment.Center, False, True, False)
                                                                                         End Sub, False, Nothing)
                                                       Else
                                                           Modulo_Animacoes.Ocultar_Tela(Espera_Circular, 300, 0, True, Nothing, False, Nothing)
                                                       End If
                                                   End Sub
        Me.DataContext = Controlador
    End Sub
    ''' <summary>
    ''' Hides the control in 150 ms, then the wait indicator in 100 ms, and only then raises
    ''' Fechou_Tela and invokes the callback. The callback is called directly, so it must not be
    ''' Nothing.
    ''' </summary>
    Sub Ocultar_Tela(ByVal Executar_CallBack As CallBack)
        Modulo_Animacoes.Ocultar_Tela(Me, 150, 0, True, Sub() Modulo_Animacoes.Ocultar_Tela(Espera_Circular, 100, 0, True, Sub()
                                                                                                                                RaiseEvent Fechou_Tela()
                                                                                                                                Executar_CallBack()
                                                                                                                            End Sub, False, Nothing), False, Nothing)
    End Sub
    ''' <summary>
    ''' The search runs as the completion callback of the indicator's show animation, so it starts
    ''' only after the indicator is on screen.
    ''' </summary>
    Private Sub B_Busca_Click() Handles B_Busca.Click
        Espera_Circular = New Espera_Circular
        Exibir_Tela(Espera_Circular, _Tela_Raiz_Pai, _Tela_Em_Si_Pai, False, 100, 0, True, AddressOf Pesquisar, Nothing, False, Nothing)
    End Sub
    Public Sub Pesquisar()
        Dim Control_Foco As Object = B_Busca
        ' Only failures are handled here; the success path ends in the controller's
        ' Pesquisa_Concluida handler.
        Try
            Controlador.Pesquisar_Parcelas(True)
        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            Dim Controle_Foco_Correto As Boolean = False
            ' Both "Data Inicial" and "Data Emissão" point to Data_Inicio. Any other field name
            ' leaves B_Busca as the target and keeps the date menu closed.
            Select Case ex.Nome_Campo
                Case "Data Inicial"
                    Control_Foco = Data_Inicio
                    Controle_Foco_Correto = True
                Case "Data Final"
                    Control_Foco = Data_Fim
                    Controle_Foco_Correto = True
                Case "Data Emissão"
                    Control_Foco = Data_Inicio
                    Controle_Foco_Correto = True
            End Select
            Modulo_Animacoes.Ocultar_Tela(Espera_Circular, 300, 0, True, Nothing, False, Nothing)
            ' Control_Foco is typed Object, so Mensagem_Erro is set through late binding and the
            ' chosen control must expose that property.
            Control_Foco.Mensagem_Erro = ex.Message
            Dialogo.Exibir(_Tela_Raiz_Pai, _Tela_Em_Si_Pai, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno_Automatico, Nothing, Control_Foco,
                           Sub()
                               ' Reopens the M_Data submenu only when the missing field was one of
                               ' the three date fields.
                               If Controle_Foco_Correto Then M_Data.IsSubmenuOpen = True
                           End Sub, "", TextAlignment.Center, False, True, False)
        Catch ex As Exception
            Modulo_Animacoes.Ocultar_Tela(Espera_Circular, 300, 0, True, Nothing, False, Nothing)
            Dialogo.Exibir(_Tela_Raiz_Pai, _Tela_Em_Si_Pai, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno_Automatico, Nothing, Control_Foco, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub
    ''' <summary>
    ''' The result is raised before error messages are cleared and before closing. An empty lambda
    ''' is passed because Ocultar_Tela invokes its callback unconditionally.
    ''' </summary>
    Public Sub B_Gravar_Click() Handles B_Gravar.Click
        RaiseEvent Concluiu_Pesquisa(Controlador.Confirmou)
        Limpa_Mensagens_Erro(Me)
        If _Fechar_Automatico Then
            Ocultar_Tela(Sub()
                         End Sub)
        Else
            RaiseEvent Fechou_Tela()
        End If
    End Sub
    ''' <summary>
    ''' Unlike Ocultar_Tela, this hides only the control, in 300 ms, and leaves the wait indicator
    ''' untouched.
    ''' </summary>
    Public Sub B_Voltar_Click() Handles B_Voltar.Click
        Controlador.Cancelou()
        Limpa_Mensagens_Erro(Me)
        If _Fechar_Automatico Then
            Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou_Tela(), False, Nothing)
        Else
            RaiseEvent Fechou_Tela()
        End If
    End Sub

#Region "Eventos"
    Private Sub UC_Rec_Credito_Lanc_Ident_Busca_Filtro_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front and reset to False for unlisted keys or when Ctrl or
        ' Alt is held, so those reach other handlers.
        e.Handled = True
        Dim Tecla_Alt As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Alt) = ModifierKeys.Alt
        Dim Tecla_Ctrl As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control
        Dim Tecla_Sistema As Key = If(e.Key = Key.System, e.SystemKey, e.Key)
        If Not Tecla_Ctrl And Not Tecla_Alt Then
            Select Case e.Key
                Case Key.F2
                    ' For example, with two rows selected and Menu_Aberto True, this exits while
                    ' e.Handled is still True, so F2 is swallowed without saving.
                    If Controlador.Lista_Selecionada.Count > 0 And Controlador.Menu_Aberto Then Exit Sub
                    If B_Gravar.IsEnabled Then
                        B_Gravar.Focus() : B_Gravar_Click()
                    End If
                Case Key.F11
                    ' On a single-line If, both statements after the colon run only when B_Busca
                    ' is enabled.
                    If B_Busca.IsEnabled Then B_Busca.Focus() : B_Busca_Click()
                Case Key.Escape
                    If B_Voltar.IsEnabled Then B_Voltar_Click()
                Case Else
                    e.Handled = False
            End Select
        Else
            e.Handled = False
        End If
    End Sub
    ''' <summary>
    ''' Puts focus on the account field as soon as the control is loaded.
    ''' </summary>
    Private Sub UC_Rec_Credito_Lanc_Ident_Busca_Filtro_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Setar_Foco()
    End Sub
#End Region

#Region "Funções"
    Private Sub Setar_Foco()
        Conta_Busca.Focus()
    End Sub

#End Region


    Private Sub DataGrid_Resultados_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles DataGrid_Resultados.SelectionChanged
        ' Each change passes the complete current selection as a typed collection, not only the
        ' rows added or removed.
        Controlador.Atualizar_Valor_Selecionado(DataGrid_Resultados.SelectedItems.ToObservableCollection(Of View_Financeiro_Contas_Bancarias_Lancamentos)())
    End Sub

    Private Sub Conta_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Conta_Busca.Clicou_Lupa
        ' Opens the controller's account search inside this control's own root grids, seeded with
        ' the text currently typed in Conta_Busca.
        Controlador.Detalhe_Conta.Selecionar(Tela_Raiz_Lancamento_Nao_Identificado,
                                             Tela_Em_Si_Lancamento_Nao_Identificado,
                                             "Contas Bancárias - Busca",
                                             B_Busca, Nothing, Conta_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Conta_Busca,
                                             False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub
End Class
