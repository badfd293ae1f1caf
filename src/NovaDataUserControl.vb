' Asks the user for a replacement date and hands it back to the caller through the
' Retorna_Nova_Data event. F2 and Escape do the same as the confirm and back buttons. Confirming
' with no date shows a warning dialog hosted in the grid given to the constructor and marks the
' date field with an error instead of closing.
Imports S9_Funcoes
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class NovaDataUserControl
    Public Property Nova_Data As Date?
    Public Event Retorna_Nova_Data(ByVal Data As Date)
    Private _Container As Grid
    Public Sub New(ByVal Container As Grid)
        InitializeComponent()
        _Container = Container
    End Sub
#Region "Eventos Internos"

    Private Sub UC_Nova_Data_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Keys are marked handled by default, and only keys other than F2 and Escape are passed on
        ' to other handlers.
        e.Handled = True

        Select Case e.Key
            Case Key.F2
                Button_Confirmar_Click()
            Case Key.Escape
                Button_Voltar_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub
#End Region

#Region "Eventos Controles"
    Private Sub Button_Confirmar_Click() Handles Button_Confirmar.Click
        If Nova_Data Is Nothing Then
            Dialogo.Exibir(_Container, Tela_Em_Si, "Atenção",
                                      "O campo 'Nova Data' deve ser informado.", _
                                      Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, _
                                      Campo_Data)
            Campo_Data.Mensagem_Erro = "O campo 'Nova Data' deve ser informado."
            Exit Sub
        End If
        RaiseEvent Retorna_Nova_Data(Nova_Data)
        Modulo_Animacoes.Ocultar_Tela(Me)
    End Sub

    Private Sub Button_Voltar_Click() Handles Button_Voltar.Click
        Modulo_Animacoes.Ocultar_Tela(Me)
    End Sub
#End Region

End Class
