' Asks for the settlement date of a loan on the movement line of the parent screen and writes it
' back when confirmed. The constructor copies the line's current date into Data_Acerto and binds
' the window to itself. Confirmar reads the date control, rejects an empty or past date with a
' modal warning, then stores the date on the line, logs it and hides the screen. After hiding, the
' Confirmou or Cancelou callback raises its event and returns focus to the control the caller
' supplied. F2 and Escape act as the two buttons.
Imports System.ComponentModel
Imports S9_Classe_Dados

Partial Public Class Tela_Informar_Data_Acerto_Emprestimo
    Implements INotifyPropertyChanged

    Private _Retorno_Foco As System.Windows.Controls.Control
    Private _Tela_Pai As S9_Telas.ITela_Movimento
    Public Event Cancelou()
    Public Event Confirmou()

#Region "Propriedades"

    ''' <summary>
    ''' Shadows a base member of the same name while implementing the interface, so bindings listen
    ''' to this event, which Envia_Propriedade_Alterada raises.
    ''' </summary>
    Public Shadows Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged


    Private _Data_Acerto As Date?
    Public Property Data_Acerto As Date?
        Get
            Return _Data_Acerto
        End Get

        Set(ByVal value As Date?)
            _Data_Acerto = value

            Envia_Propriedade_Alterada("Data_Acerto")
        End Set
    End Property

#End Region



    Public Sub New(ByVal Tela_Pai As ITela_Movimento, ByVal Retorno_Foco As System.Windows.Controls.Control)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        _Retorno_Foco = Retorno_Foco
        _Tela_Pai = Tela_Pai
        ' Prefills from the parent's line, so reopening shows the date saved last time.
        Me.Data_Acerto = _Tela_Pai.Controlador_Movimento.Linha.Data_Acerto_Emprestimo
        ' Set after Data_Acerto, so the bindings read the value already loaded.
        Me.DataContext = Me


    End Sub

#Region "Métodos"

    Public Shadows Sub Envia_Propriedade_Alterada(ByVal Propriedade As String)

        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(Propriedade))

    End Sub

#End Region

#Region "Eventos"

    ''' <summary>
    ''' On any failed check the handler exits before touching the line, so the stored date keeps its
    ''' old value.
    ''' </summary>
    Private Sub Button_Confirmar_Click() Handles Button_Confirmar.Click
        Button_Confirmar.Focus()
        Dim Mensagem_Erro As String
        ' The empty check comes first, so the comparison below never sees Nothing.
        If Data_Acerto_Emprestimo.Data_Selecionada Is Nothing Then
            Mensagem_Erro = "O campo 'Data de Acerto' deve ser preenchido."
            Data_Acerto_Emprestimo.Mensagem_Erro = Mensagem_Erro
            S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", Mensagem_Erro, Data_Acerto_Emprestimo, Nothing, Nothing, False, "OK", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio)
            Exit Sub

        ElseIf Data_Acerto_Emprestimo.Data_Selecionada < Now.Date Then
            Mensagem_Erro = "A data não pode ser inferior à data atual."
            Data_Acerto_Emprestimo.Mensagem_Erro = Mensagem_Erro
            S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", Mensagem_Erro, Data_Acerto_Emprestimo, Nothing, Nothing, False, "OK", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio)
            Exit Sub
        End If

        ' The value is taken from the date control's selection, not from the Data_Acerto property.
        _Tela_Pai.Controlador_Movimento.Linha.Data_Acerto_Emprestimo = Data_Acerto_Emprestimo.Data_Selecionada

        ' The log screen is Entrada when the movement is an entry and Saida otherwise; the text
        ' records the date, sequence and operation type of the line.
        S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Movimento, If(_Tela_Pai.Controlador_Movimento.Entrada_Saida_Enum = S9_Ambiente.Enumerador.Movimento.Tipo_Movimento.Entrada,
                                                                                                  S9_Classe_Dados.Util.Log.Enum.Telas.Entrada,
                                                                                                  S9_Classe_Dados.Util.Log.Enum.Telas.Saida), S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Nenhum, "Gravou " & "Data de Acerto de Empréstimo:" & Data_Acerto_Emprestimo.Data_Selecionada.Value & " na " & _Tela_Pai.Controlador_Movimento.Entrada_Saida & " Seq.: " & _Tela_Pai.Controlador_Movimento.Linha.Sequencia & " Tipo Operação:" & _Tela_Pai.Controlador_Movimento.Linha.Tipo_Operacao)

        Call S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, AddressOf Animacao_Finalizada_Confirmado, False, Nothing)

    End Sub

    Private Sub Button_Voltar_Click() Handles Button_Voltar.Click

        Call S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, AddressOf Animacao_Finalizada_Cancelar, False, Nothing)

    End Sub

    ''' <summary>
    ''' Handled starts True and goes back to False only for other keys, so F2 and Escape stop here
    ''' even when their button is disabled.
    ''' </summary>
    Private Sub Tela_Informar_Data_Acerto_Emprestimo_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        e.Handled = True

        Select Case e.Key

            Case System.Windows.Input.Key.F2

                If Button_Confirmar.IsEnabled = True Then

                    Call Button_Confirmar_Click()

                End If

            Case System.Windows.Input.Key.Escape

                If Button_Voltar.IsEnabled = True Then

                    Call Button_Voltar_Click()

                End If

            Case Else

                e.Handled = False

        End Select

    End Sub

    Private Sub Tela_Informar_Data_Acerto_Emprestimo_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' A Static local in an instance method is kept per instance, so a repeated Loaded on the
        ' same window does not move focus again.
        Static FoiCarregada As Boolean = False

        If FoiCarregada = True Then

            Exit Sub

        End If

        FoiCarregada = True
        ' Next moves focus from the window to its first focusable child.
        Dim MoveFocusParaDataAcerto As New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next)
        Me.MoveFocus(MoveFocusParaDataAcerto)

    End Sub

#End Region

#Region "Call backs"

    Private Sub Animacao_Finalizada_Confirmado()

        ' Listeners run before focus goes back to the caller's control.
        RaiseEvent Confirmou()
        _Retorno_Foco.Focus()

    End Sub

    Private Sub Animacao_Finalizada_Cancelar()

        RaiseEvent Cancelou()
        _Retorno_Foco.Focus()

    End Sub

#End Region

End Class
