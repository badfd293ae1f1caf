Imports System.IO
Imports System.Threading.Tasks
Imports S9_Ambiente

''' <summary>
''' The log of the SAT device of the branch: asked of the device (its answer
''' "session|code|message|SEFAZ code|SEFAZ message|log in Base64", code 15000 when extracted), shown line by
''' line, written to a text file or put in a new e-mail message.
''' </summary>
Public Class Classe_SAT_Extrair_Logs
    Inherits Classe_SAT_Resposta

    Public Const Log_Extraido As String = "15000"

    Private _Linhas_Log As New List(Of String)

    ''' <summary>The lines of the log last extracted.</summary>
    Public Property Linhas_Log As List(Of String)
        Get
            Return _Linhas_Log
        End Get
        Set(value As List(Of String))
            SetProperty(_Linhas_Log, value)
        End Set
    End Property

    ''' <summary>Reads the device's answer: its codes and messages, and the lines of the log when it was extracted.</summary>
    Public Sub Ler_Resposta(Resposta As String)
        Dim Parte = Ler_Codigos(Resposta)
        If Codigo_Mensagem_Retorno <> Log_Extraido Then
            Linhas_Log = New List(Of String)
            Exit Sub
        End If
        Dim Texto = Text.Encoding.UTF8.GetString(Convert.FromBase64String(Parte(5)))
        Linhas_Log = Texto.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries).ToList()
    End Sub

    ''' <summary>Asks the device of the branch (its activation code) for its log.</summary>
    Public Function Extrair_Log() As Task
        Return Task.Run(Sub()
                            Dim Dispositivo As New Dispositivo_SAT
                            If Dispositivo.Controlador_Parametros_SAT Is Nothing Then Throw New InvalidOperationException("O SAT não foi configurado nesta filial.")
                            Ler_Resposta(Dispositivo.Extrair_Logs(Dispositivo.Controlador_Parametros_SAT.Codigo_Ativacao))
                        End Sub)
    End Function

    ''' <summary>The query of the screen: the log extracted from the device.</summary>
    Public Function Efetuar_Consulta() As Task
        Return Extrair_Log()
    End Function

    Private Function Arquivo_Log() As String
        If Linhas_Log.Count = 0 Then Throw New InvalidOperationException("Consulte o log do SAT antes.")
        Dim Caminho = Path.Combine(Ambiente.Sistema.StartUpPath, "Log_SAT_" & Date.Now.ToString("yyyyMMdd_HHmmss") & ".txt")
        File.WriteAllLines(Caminho, Linhas_Log)
        Return Caminho
    End Function

    ''' <summary>Writes the log extracted to a text file beside the program and opens it.</summary>
    Public Function Exportar_Log() As Task
        Return Task.Run(Sub() Process.Start(Arquivo_Log()))
    End Function

    ''' <summary>Writes the log to a text file and opens a new message of the mail program with it.</summary>
    Public Function Enviar_Log_Por_Email() As Task
        Return Task.Run(Sub()
                            Dim Caminho = Arquivo_Log()
                            Process.Start("mailto:?subject=" & Uri.EscapeDataString("Log do SAT " & Path.GetFileName(Caminho)) &
                                          "&body=" & Uri.EscapeDataString(String.Join(vbCrLf, Linhas_Log)))
                        End Sub)
    End Function

End Class
