' Provides a partial-payment panel that sits inside a ReceiptPaymentScreen. Confirming runs the
' parent controller's partial-screen validation and raises Confirmou only when it passes.
' Cancelling hides the panel with an animation and then returns focus to the parent's B_Receber
' button. F2 and Escape, pressed without Ctrl or Alt, act as the confirm and cancel buttons.
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports S9_Funcoes
Imports S9_Excecao
Imports S9_Excecao.Excecoes


Partial Public Class UC_Parcial_v2

#Region "Propriedades"

    ''' <summary>
    ''' Parent screen from the constructor, used for its controller, its dialog host and returning
    ''' focus.
    ''' </summary>
    Private _Tela_Pai As ReceiptPaymentScreen

#End Region

#Region "Eventos"

    ''' <summary>
    ''' The panel does not hide itself on confirm; handling is left to subscribers.
    ''' </summary>
    Public Event Confirmou()

#End Region

#Region "Construtor"

    Public Sub New(Tela_Pai As ReceiptPaymentScreen)

        _Tela_Pai = Tela_Pai
        InitializeComponent()

    End Sub

#End Region

#Region "Metodos"

    Private Sub B_Cancelar_Parcial_Click() Handles B_Cancelar_Parcial.Click

        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me,
                                                    completion_Method:=
                                                    Sub()
                                                        ' Focus moves only after the hide animation
                                                        ' completes.
                                                        _Tela_Pai.B_Receber.Focus()
                                                    End Sub)

    End Sub
    Private Sub UC_Parcial_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' The key starts as handled; other keys and modified keys reset this so they propagate.
        e.Handled = True
        Dim alt_apertado As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Alt) = ModifierKeys.Alt
        Dim ctrl_apertado = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control
        Dim tecla As Key = If(e.Key = Key.System, e.SystemKey, e.Key)

        If ctrl_apertado = False And alt_apertado = False Then

            Select Case tecla
                Case Key.F2

                    ' Disabled buttons make their shortcut do nothing; otherwise focus moves to
                    ' the button before its handler runs directly.
                    If B_Confirmar_Parcial.IsEnabled = True Then
                        B_Confirmar_Parcial.Focus()
                        B_Confirmar_Parcial_Click()
                    End If

                Case Key.Escape

                    If B_Cancelar_Parcial.IsEnabled = True Then
                        B_Cancelar_Parcial.Focus()
                        B_Cancelar_Parcial_Click()
                    End If

                Case Else

                    e.Handled = False

            End Select

        Else
            e.Handled = False
        End If

    End Sub
    Private Sub B_Confirmar_Parcial_Click() Handles B_Confirmar_Parcial.Click

        Try
            'Apenas para validar as informações na tela.
            _Tela_Pai.Controlador.Validar_Tela_Parcial()
        Catch ex As Validacao.Campo_Obrigatorio_Branco

            ' Only a blank Vencimento gets an inline error and a dialog; other blank fields are
            ' rethrown.
            If ex.Nome_Campo = Vencimento.Name Then

                Vencimento.Mensagem_Erro = ex.Message

                Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si,
                                   Cabecalho:="",
                                   Mensagem:=ex.Message,
                                   completion_Method:=Sub()
                                                          Vencimento.Focus()
                                                      End Sub)

            Else

                Throw ex

            End If

            ' Skips Confirmou when validation failed.
            Exit Sub

        End Try

        RaiseEvent Confirmou()

    End Sub

#End Region

End Class
