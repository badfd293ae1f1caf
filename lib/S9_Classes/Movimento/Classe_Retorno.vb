''' <summary>
''' The result of a routine that reports its failure instead of throwing it (Classe_Movimento.Gravar
''' with a Retorno): the error met, if any, and its message.
''' </summary>
Public Class Classe_Retorno

    ''' <summary>The error the routine met (Nothing when it ended well).</summary>
    Public Property Erro As Exception

    Public ReadOnly Property Houve_Erro As Boolean
        Get
            Return Erro IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property Mensagem_Erro As String
        Get
            Return If(Erro Is Nothing, "", Erro.Message)
        End Get
    End Property

End Class
