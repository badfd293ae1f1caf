Imports System.Windows
Imports S9_Classes

Partial Public Class Tela_SAT_Atualizar

    ''' <summary>
    ''' Asks the SAT of the branch (its activation code) to update its basic software and shows the device's answer
    ''' ("session|code|message|SEFAZ code|SEFAZ message"): its return code and message and the tax authority's; a
    ''' device that does not answer shows why.
    ''' </summary>
    Private Async Sub B_Atualizar_Click(sender As Object, e As RoutedEventArgs) Handles B_Atualizar.Click
        B_Atualizar.IsEnabled = False
        Dim Resposta As String = ""
        Dim Erro As Exception = Nothing
        Await Task.Run(Sub()
                           Try
                               Dim Dispositivo As New Dispositivo_SAT
                               If Dispositivo.Controlador_Parametros_SAT Is Nothing Then Throw New InvalidOperationException("O SAT não foi configurado nesta filial.")
                               Resposta = Dispositivo.Atualizar_Software_SAT(Dispositivo.Controlador_Parametros_SAT.Codigo_Ativacao)
                           Catch ex As Exception
                               Erro = ex
                           End Try
                       End Sub)
        B_Atualizar.IsEnabled = True

        If Erro IsNot Nothing Then
            Text_Cogido_Mensagem_Retorno.Text = "0"
            Text_Mensagem_Retorno.Text = Erro.Message
            Text_Cogido_Mensagem_SEFAZ.Text = "0"
            Text_Mensagem_SEFAZ.Text = ""
            Return
        End If

        Dim Partes = If(Resposta, "").Split("|"c)
        Dim Parte = Function(i As Integer) If(Partes.Length > i, Partes(i), "")
        Text_Cogido_Mensagem_Retorno.Text = Parte(1)
        Text_Mensagem_Retorno.Text = Parte(2)
        Text_Cogido_Mensagem_SEFAZ.Text = Parte(3)
        Text_Mensagem_SEFAZ.Text = Parte(4)
    End Sub

End Class
