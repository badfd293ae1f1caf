''' <summary>
''' STAND-IN for the connection to the PostgreSQL database of the program's other edition, a server outside this
''' program: it is not reached, so opening the connection fails and nothing is read or written there.
''' </summary>
Public Class Criptografia_Inject_SQL

    ''' <summary>The open connection (none: the other database is not reached).</summary>
    Public ReadOnly Property Con As Object = Nothing

    Public Sub Abre_Conexao_NPGSQL()
        Throw New Exception("Não foi possível comunicar com o banco de dados da outra edição. Nada foi gravado nele.")
    End Sub

    Public Function Prepara_Comando_ParamentrosNpgSQL(Sql As String, Conexao As Object) As Object
        Throw New Exception("Não foi possível comunicar com o banco de dados da outra edição. Nada foi gravado nele.")
    End Function

    Public Sub Fecha_Conexao_NPgSQL()
    End Sub

End Class
