' Drives a vehicle dispatch screen whose bindings use a Classe_Transporte_Despacho controller as
' data context. Atualiza shows a circular wait overlay and starts the controller's search; the
' controller's Pesquisa_Concluida event hides that overlay and focuses the vehicle search box.
' Selection in the vehicle list sets three enable flags, which raise PropertyChanged so the
' dispatch, details and return buttons follow the status of the selected rows. The buttons open a
' confirmation dialog, a DeliveryScreen or a Tela_Retorno_Entrega, and each path that changes
' transport data re-runs Pesquisar so the list is refreshed.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Utilitarios_Dados
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRio_Funcoes

Public Class DispatchScreen
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below attach to its events, and created at field
    ''' initialisation so the constructor can use it as DataContext.
    ''' </summary>
    Private WithEvents _Controlador As New Classe_Transporte_Despacho
    ''' <summary>
    ''' Holds the wait overlay shown by Atualiza until the search-completed handler hides it and
    ''' clears the field.
    ''' </summary>
    Private _Espera_Circular As Espera_Circular
    Private WithEvents _Tela_Entrega As DeliveryScreen

    Public Overloads ReadOnly Property Tela_Enum As Tela_Origem_Logs
        Get
            Return 157
        End Get
    End Property

    Public ReadOnly Property Controlador As Classe_Transporte_Despacho
        Get
            Return Me._Controlador
        End Get
    End Property

    Private _Habilita_Detalhes As Boolean = False
    ''' <summary>
    ''' The setter raises PropertyChanged on every assignment, even when the value is unchanged; the
    ''' same holds for the other two flags.
    ''' </summary>
    Public Property Habilita_Detalhes As Boolean
        Get
            Return _Habilita_Detalhes
        End Get
        Set(value As Boolean)
            _Habilita_Detalhes = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Habilita_Detalhes"))
        End Set
    End Property

    Private _Habilita_Confirmar_Retorno As Boolean = False
    Public Property Habilita_Confirmar_Retorno As Boolean
        Get
            Return _Habilita_Confirmar_Retorno
        End Get
        Set(value As Boolean)
            _Habilita_Confirmar_Retorno = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Habilita_Confirmar_Retorno"))
        End Set
    End Property

    Private _Habilita_Despacho As Boolean = False
    Public Property Habilita_Despacho As Boolean
        Get
            Return _Habilita_Despacho
        End Get
        Set(value As Boolean)
            _Habilita_Despacho = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Habilita_Despacho"))
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
        ' Bindings without an explicit source resolve against the controller, not against this
        ' screen.
        Me.DataContext = Me.Controlador
    End Sub

#Region "Métodos"

    ''' <summary>
    ''' The overlay is stored in the field before Pesquisar starts, so the completion handler can
    ''' find it and hide it.
    ''' </summary>
    Public Sub Atualiza()

        Me._Espera_Circular = New Espera_Circular With {.Focusable = False, .IsTabStop = False}

        Exibir_Tela(Me._Espera_Circular, Me.Grid_Raiz, Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, False, Nothing)

        Me.Controlador.Pesquisar()

    End Sub

    ''' <summary>
    ''' Builds a comma-separated list of sequence numbers for the prompt; three sequences 3, 7 and 9
    ''' give "3,7,9". Callers must pass at least one sequence, because Aggregate without a seed
    ''' throws on an empty sequence.
    ''' </summary>
    Public Sub Exibir_Recebimento_Sequencias_Entregues(Sequencias As IEnumerable(Of Integer))

        Dim Texto_Dialogo = ""

        If Sequencias.Count = 1 Then
            Texto_Dialogo = Sequencias.Select(Function(F) F.ToString).First
        Else
            Texto_Dialogo = Sequencias.Select(Function(F) F.ToString).Aggregate(Function(F1, F2) F1 & "," & F2)
        End If

        Dim D As New Dialogo(Grid_Raiz, Tela_Em_Si, "Atenção", "A(s) sequência(s) " & Texto_Dialogo & " esta(ão) configurada(s) para efetivar o financeiro após a entrega. Deseja efetivar o financeiro da(s) sequência(s) entregue(s)?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Confirmar_Retorno, False, "", True, False)

        AddHandler D.Dialogo_Concluido, Sub(Dialogo, Args)

                                            'Confirma que financeiro seja recebido
                                            If Dialogo.Botao_Selecionado = "Sim" Then


                                            End If

                                            'Não faz nada
                                            If Dialogo.Botao_Selecionado = "Não" Then
                                            End If

                                        End Sub
    End Sub

#End Region

#Region "Eventos"

    Private Sub UC_Fiscal_Rel_Espelho_MFD_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Marks the key as handled up front and resets it only in Case Else, so only F1, F3 and
        ' Escape are consumed. F3 and Escape are consumed even while the screen is disabled.
        e.Handled = True

        Select Case e.Key

            Case Key.F1

                Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)

            Case Key.F3

                If Me.IsEnabled Then Me.Busca_Veiculo.Focus()

            Case Key.Escape
                If Me.IsEnabled Then Me.Cabecalho.Fechar()
            Case Else

                e.Handled = False

        End Select

    End Sub

    ''' <summary>
    ''' Zero selected rows disables every button. Several rows disable details and return, and
    ''' enable dispatch only if none of them is already dispatched. One row sets the flags by its
    ''' status.
    ''' </summary>
    Private Sub ListBox_Veiculos_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ListBox_Veiculos.SelectionChanged

        If Me.ListBox_Veiculos.SelectedItems.Count = 0 Then

            Me.Habilita_Confirmar_Retorno = False
            Me.Habilita_Detalhes = False
            Me.Habilita_Despacho = False

        ElseIf Me.ListBox_Veiculos.SelectedItems.Count > 1 Then
            'Há mais de um item selecionado

            Me.Habilita_Confirmar_Retorno = False
            Me.Habilita_Detalhes = False

            For Each R In Me.ListBox_Veiculos.SelectedItems

                Dim VTO = DirectCast(R, View_Transporte_Proprio)

                ' A single dispatched row in the selection disables dispatch and exits before the
                ' loop can enable it. For example, rows awaiting, partial and dispatched give
                ' Habilita_Despacho = False.
                If VTO.Situacao = Ler_Codigo(Situacao_Transporte.Despachado) Then

                    Me.Habilita_Despacho = False
                    Exit Sub

                End If

            Next

            Me.Habilita_Despacho = True

        Else

            'Somente um item na listbox está selecionado

            Select Case DirectCast(Me.ListBox_Veiculos.SelectedItem, View_Transporte_Proprio).Situacao

                ' A status not matched by any case leaves all three flags at their previous
                ' values.
                Case Ler_Codigo(Situacao_Transporte.Aguardando_Despacho)

                    'Configura visibilidade do botão confirmar retorno
                    Me.Habilita_Confirmar_Retorno = False

                    'Configura visibilidade do botão despacho
                    Me.Habilita_Despacho = True

                    'Configura visibilidade do botão detalhes
                    Me.Habilita_Detalhes = True

                Case Ler_Codigo(Situacao_Transporte.Parcialmente_Despachado)

                    'Configura visibilidade do botão confirmar retorno
                    Me.Habilita_Confirmar_Retorno = False

                    'Configura visibilidade do botão despacho
                    Me.Habilita_Despacho = True

                    'Configura visibilidade do botão detalhes
                    Me.Habilita_Detalhes = True


                Case Ler_Codigo(Situacao_Transporte.Despachado)

                    'Configura visibilidade do botão confirmar retorno do mesmo jeito
                    Me.Habilita_Confirmar_Retorno = True

                    'Configura visibilidade do botão despacho
                    Me.Habilita_Despacho = False

                    'Configura visibilidade do botão detalhes
                    Me.Habilita_Detalhes = False

            End Select

        End If

    End Sub

#End Region

#Region "Eventos Classe_Transporte_Entrega"

    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles _Controlador.Pesquisa_Concluida

        ' Queues the work on this screen's dispatcher, so the UI elements are touched on the UI
        ' thread whatever thread raised the event.
        Me.Dispatcher.BeginInvoke(Sub()

                                      'Move foco para o campo busca
                                      If Me._Espera_Circular IsNot Nothing Then

                                          ' The callback moves focus to the search box only after
                                          ' the overlay has been hidden.
                                          Ocultar_Tela(Me._Espera_Circular, 10, 0, True, Sub()

                                                                                             Me.Busca_Veiculo.Focus()

                                                                                         End Sub, False, Nothing)


                                          ' Cleared so that a later search completion without a
                                          ' new overlay takes the Else branch and only moves
                                          ' focus.
                                          Me._Espera_Circular = Nothing

                                      Else

                                          Me.Busca_Veiculo.Focus()

                                      End If

                                  End Sub)

    End Sub

    ''' <summary>
    ''' A Nothing exception means the dispatch succeeded, so an error dialog appears only on
    ''' failure. Pesquisar runs in both cases to reload the list.
    ''' </summary>
    Private Sub Despacho_Concluido(ex As Exception) Handles _Controlador.Despacho_Concluido

        Me.Dispatcher.BeginInvoke(Sub()

                                      If ex IsNot Nothing Then
                                          Dim D As New Dialogo(Grid_Raiz, Tela_Em_Si, "Atenção", "Não foi possível despachar o(s) veículo(s) selecionado(s): " & ex.Message, {"Ok"}, {"Estilo_Botao_Busca"}, False, "Ok", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Despachar, False, "", True, False)
                                      End If

                                  End Sub)

        'Atualiza listbox

        Me.Controlador.Pesquisar()

    End Sub

    Private Sub B_Despachar_Click(sender As Object, e As RoutedEventArgs) Handles B_Despachar.Click

        Dim Dialogo_Despacho = New Dialogo(Grid_Raiz, Tela_Em_Si, "Atenção", "Deseja despachar o(s) veículo(s) selecionado(s)?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Despachar, False, "", True, False)

        ' Any answer other than "Não" goes on to Despachar.
        AddHandler Dialogo_Despacho.Dialogo_Concluido, Sub(Dialogo, Args)

                                                           If Dialogo.Botao_Selecionado = "Não" Then
                                                               Exit Sub
                                                           End If

                                                           Me.Despachar()

                                                       End Sub
    End Sub

    Private Sub B_Detalhes_Click(sender As Object, e As RoutedEventArgs) Handles B_Detalhes.Click

        ' Depends on a single selected row. The details button is enabled only for a single row
        ' awaiting dispatch or partially dispatched, and the double-click path checks for Nothing
        ' before calling here.
        Dim VTP = DirectCast(Me.ListBox_Veiculos.SelectedItem, View_Transporte_Proprio)

        ' A new DeliveryScreen is created on each click and replaces the previous one in the
        ' field.
        Me._Tela_Entrega = New DeliveryScreen

        ' Anything the delivery screen's controller saves or dispatches is reflected here by
        ' re-running the search.
        AddHandler Me._Tela_Entrega.Controlador.Gravacao_Ou_Despacho_Concluido, Sub()

                                                                                     'Atualiza listbox
                                                                                     Me.Controlador.Pesquisar()

                                                                                 End Sub


        AddHandler Me._Tela_Entrega.Tela_Fechou_Sem_Tela_Busca, Sub()

                                                                     ' When the delivery screen closes, it is hidden and
                                                                     ' focus returns to the details button.
                                                                     Ocultar_Tela(Me._Tela_Entrega, 200, 0, True, Sub() Me.B_Detalhes.Focus(), False, Nothing)


                                                                 End Sub
        Me._Tela_Entrega.Exibir_Sem_Tela_Busca(Grid_Raiz, Tela_Em_Si, VTP.Ordem_Frete, True, 1)

    End Sub

    Private Sub B_Confirmar_Retorno_Click(sender As Object, e As RoutedEventArgs) Handles B_Confirmar_Retorno.Click
        Dim VTP = DirectCast(Me.ListBox_Veiculos.SelectedItem, View_Transporte_Proprio)

        Dim __Tela = New Tela_Retorno_Entrega

        ' The return screen is bound to the selected transport through its Ordem value, and
        ' Tela_Pai gives it a reference back to this screen.
        __Tela.Controlador.Ordem_Transporte = VTP.Ordem

        __Tela.Tela_Pai = Me

        Exibir_Tela(__Tela, Grid_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

#End Region

    Private Sub Tela_Loaded() Handles Me.Loaded

        'Evita que tela seja carregada duas vezes causado por abas que alteram tela principal

        Static _isLoaded As Boolean

        ' A Static local in an instance method keeps its value per instance, so each screen runs
        ' Atualiza only on its first Loaded event.
        If _isLoaded Then Exit Sub

        _isLoaded = True

        Me.Atualiza()

    End Sub

    Private Sub ListBox_Veiculos_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles ListBox_Veiculos.MouseDoubleClick


        Dim VTO = DirectCast(Me.ListBox_Veiculos.SelectedItem, View_Transporte_Proprio)

        If VTO Is Nothing Then Exit Sub

        Select Case VTO.Situacao

            ' Routes the double-click by status to the same handlers as the buttons; sender and
            ' args are passed as Nothing because those handlers do not read them.
            Case Ler_Codigo(Situacao_Transporte.Aguardando_Despacho), Ler_Codigo(Situacao_Transporte.Parcialmente_Despachado)

                'Abre tela de detalhes da entrega
                B_Detalhes_Click(Nothing, Nothing)

            Case Ler_Codigo(Situacao_Transporte.Despachado)

                'Abre tela de retorno de entrega
                B_Confirmar_Retorno_Click(Nothing, Nothing)

        End Select

    End Sub

    Public Sub Grava_Log(Descricao As String, Tipo As Tipo_Log)
        ' Logs under this screen's Tela_Enum and the current branch's Ordem, with the remaining
        ' numeric arguments set to zero.
        Gravar_Log(Modulo_Log.Movimentos,
                Tela_Enum,
                Tipo,
                0,
                Descricao,
                0,
                0,
                "",
                S9_Ambiente.Ambiente.Filial_Atual.Instancia.Ordem,
                0,
                False)
    End Sub

End Class
