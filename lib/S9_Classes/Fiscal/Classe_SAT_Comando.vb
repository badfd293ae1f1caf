Imports System.Threading.Tasks

''' <summary>
''' A command given to the SAT device of the branch with its activation code (block, unblock) or without it (query),
''' as the SAT menu's screens give them: the device's answer ("session|code|message|SEFAZ code|SEFAZ message") is
''' read into the codes and messages the screen shows; a device that does not answer, or a branch without SAT
''' settings, leaves its reason as the message of return.
''' </summary>
Public Class Classe_SAT_Comando
    Inherits Classe_SAT_Resposta

    ''' <summary>Runs the command (the device and the branch's activation code given) and reads its answer; True when the device answered.</summary>
    Public Async Function Executar(Comando As Func(Of Dispositivo_SAT, String, String)) As Task(Of Boolean)
        Try
            Dim Resposta = Await Task.Run(Function()
                                              Dim Dispositivo As New Dispositivo_SAT
                                              If Dispositivo.Controlador_Parametros_SAT Is Nothing Then Throw New InvalidOperationException("O SAT não foi configurado nesta filial.")
                                              Return Comando(Dispositivo, Dispositivo.Controlador_Parametros_SAT.Codigo_Ativacao)
                                          End Function)
            Ler_Codigos(Resposta)
            Return True
        Catch ex As Exception
            Codigo_Mensagem_Retorno = ""
            Mensagem_Retorno = ex.Message
            Codigo_Mensagem_SEFAZ = ""
            Mensagem_SEFAZ = ""
            Return False
        End Try
    End Function

End Class
