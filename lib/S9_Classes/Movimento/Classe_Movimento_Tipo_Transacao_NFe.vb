Imports JaltaRioControls

''' <summary>
''' The check, before a movement is written without its receipt, that the note it is to issue fits
''' its operation (Classe_Movimento.Valida_Modelo_Nota): a refusal is shown on the balloon given.
''' </summary>
Public Class Classe_Movimento_Tipo_Transacao_NFe

    Private ReadOnly _Movimento As Classe_Movimento

    Public Sub New(Movimento As Classe_Movimento)
        _Movimento = Movimento
    End Sub

    ''' <summary>True when the movement may be written; otherwise the balloon shows why.</summary>
    Public Function Verifica_Tipo_Transacao_NFe(Balao As JaltaRioBalaoAviso) As Boolean
        Try
            _Movimento.Valida_Modelo_Nota()
            Return True
        Catch ex As Exception
            If Balao IsNot Nothing Then
                Balao.Texto_Mensagem = ex.Message
                Balao.Exibir_Falha()
            End If
            Return False
        End Try
    End Function

End Class
