' Lets the user enter cheques for a payment and sends each entry to a cheque controller object,
' which is also the control's DataContext. The add button and F12 both call Adicionar. Adicionar
' calls the controller's Adicionar_Cheque and turns each validation exception into a message,
' using the exception's field name to pick the control that shows the error and gets focus. Remove
' deletes the selected grid rows from the controller's list and then signals Total_Formas_Contas.
' The two grids given to the constructor go to every dialog and search popup this control opens.
Imports System.ComponentModel
Imports System.Windows.Markup
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Classes
Imports S9_Funcoes

Public Class ChequePaymentControl
    Implements INotifyPropertyChanged

#Region "Atributos"
    ''' <summary>
    ''' Holds the current controller; it is only set through Substituir_Controlador, so the
    ''' DataContext always matches it.
    ''' </summary>
    Private _Controlador_Cheques As Classe_Formas_Recebimento_Pagamento_Parcela_Cheque_v2
    Private _Tela_Pai As ReceiptPaymentScreen
    ''' <summary>
    ''' The grid that hosts the dialogs; it is passed with _Container_Desabilitar to Dialogo.Exibir
    ''' and to the bank account search.
    ''' </summary>
    Private _Container As Grid
    Private _Container_Desabilitar As Grid
    Private _Campos_Habilitados As Boolean = True
#End Region

#Region "Propriedades"
    Public ReadOnly Property Controlador_Cheques() As Classe_Formas_Recebimento_Pagamento_Parcela_Cheque_v2
        Get
            Return _Controlador_Cheques
        End Get
    End Property
    Public ReadOnly Property Tela_Pai() As ReceiptPaymentScreen
        Get
            ' Found through the logical tree on first use and then cached; if the lookup returns
            ' Nothing, the next call searches again.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Logica.Localiza_Logical_Parent(Of ReceiptPaymentScreen)(Me, Nothing)
            End If

            Return _Tela_Pai
        End Get
    End Property
    Public Property Campos_Habilitados() As Boolean
        Get
            Return _Campos_Habilitados
        End Get
        Set(Value As Boolean)
            _Campos_Habilitados = Value
            ' Lets bindings to Campos_Habilitados refresh when it changes.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Campos_Habilitados"))
        End Set
    End Property
#End Region

#Region "Canais de comunicação do controle"
    ''' <summary>
    ''' Passed ByRef so the handler can write the amount into the caller's variable; if no handler
    ''' is attached, the value stays 0.
    ''' </summary>
    Public Event Requisitar_Valor(ByRef Valor As Decimal)
#End Region

#Region "Construtores"
    Public Sub New(ByVal Controlador As Classe_Formas_Recebimento_Pagamento_Parcela_Cheque_v2, ByVal Container As Grid, ByVal Container_Desabilitar As Grid)

        ' Esta chamada é exigida pelo Windows Form Designer.
        InitializeComponent()

        _Container = Container
        _Container_Desabilitar = Container_Desabilitar

        Substituir_Controlador(Controlador)

    End Sub
#End Region

#Region "Manipulações Internas"
    Private Sub TextBox_Sequencia_PreviewTextInput(ByVal sender As Object, ByVal e As System.Windows.Input.TextCompositionEventArgs) Handles Numero_Cheque.PreviewTextInput
        'Bloqueia caracteres não numéricos
        If Funcoes.Verifica_Tecla_Integer(e.Text, False) = "" Then
            e.Handled = True
        End If
    End Sub
    Private Sub TextBox_Sequencia_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Numero_Cheque.KeyDown
        'Captura Enter
        If e.Key = Input.Key.Enter Then
            e.Handled = True

            'Move pro próximo
            Numero_Cheque.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))

        ElseIf e.Key = Input.Key.Escape Then
            e.Handled = True
            Numero_Cheque.Undo()
        End If
    End Sub
    Private Sub TextBox_Sequencia_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Numero_Cheque.PreviewKeyDown
        ' A typed space does not pass through PreviewTextInput in a WPF TextBox, so it has to be
        ' blocked here.
        If e.Key = Input.Key.Space Then
            e.Handled = True
        End If
    End Sub
    Private Sub Button_Lancar_Parcelas_Click() Handles Button_Lancar_Parcelas.Click
        Adicionar()
    End Sub
    Private Sub Conta_Busca_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Conta_Busca.Clicou_Lupa
        ' The selected account is written back into Conta_Busca.
        Controlador_Cheques.Detalhe_Conta_Bancaria.Selecionar(_Container, _Container_Desabilitar, "Contas Bancárias - Busca", Conta_Busca, Nothing, "", Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing, False, False, , Nothing, 0, True, True, True, "")
    End Sub

    Private Sub PART_Remover_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles PART_Remover.Click
        ' With nothing selected, a dialog is shown and focus returns to the remove button.
        If DataGrid_Parcelas.SelectedItems.Count = 0 Then
            Call Dialogo.Exibir(Me._Container, Me._Container_Desabilitar, "Atenção", "Selecione ao menos um cheque para remover.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, PART_Remover, Nothing, "", TextAlignment.Center, False, True, False)

        Else
            Dim I As Integer

            ' Goes backwards because removing an item from the bound list also removes it from
            ' SelectedItems; with 3 selected, indices 2, 1 and 0 stay valid.
            For I = DataGrid_Parcelas.SelectedItems.Count - 1 To 0 Step -1
                _Controlador_Cheques.Lista_Formas_Contas.Remove(DataGrid_Parcelas.SelectedItems(I))
            Next

            ' Signals the change once after all removals so the bound total is read again.
            _Controlador_Cheques.Envia_Propriedade_Alterada("Total_Formas_Contas")
        End If
    End Sub
#Region "Atalhos do teclado"
    Private Sub UC_Pag_Cheques_v2_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        Dim teclaAlt As Boolean = ((System.Windows.Input.Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Alt) = ModifierKeys.Alt)
        Dim teclaCtrl As Boolean = ((System.Windows.Input.Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control)

        Dim KeyPress As Key
        ' While Alt is held WPF reports Key.System and the real key is in SystemKey.
        If e.Key = Key.System Then
            KeyPress = e.SystemKey 'alt + teclas
        Else
            KeyPress = e.Key 'teclas
        End If

        ' F12 acts only when neither Ctrl nor Alt is pressed.
        If Not teclaCtrl And Not teclaAlt Then
            Select Case KeyPress
                    'Funcionalidades
                Case Input.Key.F12 'Confirmar
                    e.Handled = True

                    If Button_Lancar_Parcelas.IsEnabled = True Then
                        ' Focus moves to the button before adding, so any field still being edited
                        ' loses focus first.
                        Button_Lancar_Parcelas.Focus()
                        Button_Lancar_Parcelas_Click()
                    End If
            End Select

        End If

    End Sub
#End Region
    'Insere total das parcelas no campo valor
    Private Sub B_Total_Parc_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Total_Parc.Click
        ' The amount starts at 0 and whatever the Requisitar_Valor handler writes is copied into
        ' the controller.
        Dim Valor As Decimal = 0
        RaiseEvent Requisitar_Valor(Valor)
        _Controlador_Cheques.Valor = Valor
        B_Total_Parc.Focus()
    End Sub
#End Region

#Region "Métodos Públicos"
    Public Sub Substituir_Controlador(ByVal Novo As Classe_Formas_Recebimento_Pagamento_Parcela_Cheque_v2)
        ' Setting DataContext to the new controller moves every binding to it.
        _Controlador_Cheques = Novo
        Me.DataContext = _Controlador_Cheques

    End Sub
#End Region

#Region "Métodos Privados"
    Private Sub Adicionar()
        ' Error marks from the last attempt are cleared first, so only the new error shows.
        Funcoes.Limpa_Mensagens_Erro(Me)

        Dim Mensagem_Erro As String = ""
        ' The button keeps focus when the error cannot be tied to a field.
        Dim Controle_Foco As Object = Button_Lancar_Parcelas

        Try
            _Controlador_Cheques.Adicionar_Cheque()

            ' The start date is cleared only after a successful add.
            Me._Controlador_Cheques.Data_Inicial = Nothing

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            Mensagem_Erro = ex.Message

            ' Each field name is matched to the control that should show the error.
            Select Case ex.Nome_Campo
                Case "Valor"
                    Controle_Foco = Valor
                Case "Conta"
                    Controle_Foco = Conta_Busca
                Case "Intervalo"
                    Controle_Foco = Intervalo
                Case "Tipo de Intervalo"
                    Controle_Foco = Tipo_Intervalo
                Case "Data"
                    Controle_Foco = Data_Inicial
                Case "Cliente"
                    ' The client field is on the parent screen: its summary is shown and the
                    ' message uses the parent's Cliente_Fornecedor label.
                    Controle_Foco = Tela_Pai.Cliente_Busca

                    Tela_Pai.Exibe_Resumo = True

                    Mensagem_Erro = "O campo '" & Tela_Pai.Cliente_Fornecedor & "' deve ser preenchido."

                Case Else
                    ' Field names not listed skip the field mark but still show the dialog below
                    ' with focus on the button.
                    GoTo Segue
            End Select

            ' Controle_Foco is an Object, so Mensagem_Erro is bound at run time; the call is
            ' queued on the dispatcher to run after this method returns.
            Me.Dispatcher.BeginInvoke(Sub()
                                          Controle_Foco.Mensagem_Erro = Mensagem_Erro
                                      End Sub)

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            Mensagem_Erro = ex.Message

            Select Case ex.Nome_Campo
                Case "Valor"
                    Controle_Foco = Valor
                Case "Qtde."
                    Controle_Foco = Quantidade_Parcelas
                Case Else
                    GoTo Segue
            End Select

            Me.Dispatcher.BeginInvoke(Sub()
                                          Controle_Foco.Mensagem_Erro = Mensagem_Erro
                                      End Sub)

        Catch ex As S9_Excecao.Excecoes.Validacao.Valor_Fora_Limites

            Mensagem_Erro = ex.Message

            ' For quantity the message uses the limit; with Maximo = 12 it reads "A tela está
            ' configurada para aceitar até 12 cheque(s)."
            If ex.Campo = "Qtde." Then
                Controle_Foco = Quantidade_Parcelas
                Mensagem_Erro = "A tela está configurada para aceitar até " & ex.Maximo & " cheque(s)."
            Else : GoTo segue
            End If

            Me.Dispatcher.BeginInvoke(Sub()
                                          Controle_Foco.Mensagem_Erro = Mensagem_Erro
                                      End Sub)

        Catch ex As S9_Excecao.Excecoes.Validacao.Periodo_Acima_Limites

            Mensagem_Erro = ex.Message

            If ex.Campo = "Intervalo" Then
                Controle_Foco = Intervalo
            Else : GoTo segue
            End If

            Me.Dispatcher.BeginInvoke(Sub()
                                          Controle_Foco.Mensagem_Erro = Mensagem_Erro
                                      End Sub)

        Catch ex As Exception
            ' Any other exception shows its message, with focus going back to the button.
            Mensagem_Erro = ex.Message

        End Try

segue:
        ' An empty message means the cheque was added, so focus goes back to Valor for the next
        ' entry.
        If Mensagem_Erro <> "" Then
            Call Dialogo.Exibir(Me._Container, Me._Container_Desabilitar, "Atenção", Mensagem_Erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Controle_Foco, Nothing, "", TextAlignment.Center, False, True, False)
        Else
            Valor.Focus()
        End If

    End Sub
#End Region

#Region "Eventos"
    ''' <summary>
    ''' Raised by Campos_Habilitados so its bindings update.
    ''' </summary>
    Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
#End Region
End Class
