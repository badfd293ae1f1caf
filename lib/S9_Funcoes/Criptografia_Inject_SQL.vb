Imports Npgsql
Imports S9_Ambiente

''' <summary>
''' The connection to the PostgreSQL database of the program's other edition, on the server its setting names
''' (Conexao_PostgreSQL, Ambiente.Banco_Dados): opened, its commands prepared with their parameters, closed.
''' </summary>
Public Class Criptografia_Inject_SQL

    ''' <summary>The open connection.</summary>
    Public ReadOnly Property Con As NpgsqlConnection

    ''' <summary>Opens the connection; refused while the setting names no database.</summary>
    Public Sub Abre_Conexao_NPGSQL()
        If String.IsNullOrWhiteSpace(Ambiente.Banco_Dados.Conexao_PostgreSQL) Then
            Throw New Exception("Informe a conexão com o banco de dados PostgreSQL da outra edição (Conexao_PostgreSQL) no arquivo de configurações.")
        End If
        _Con = New NpgsqlConnection(Ambiente.Banco_Dados.Conexao_PostgreSQL)
        _Con.Open()
    End Sub

    ''' <summary>The command of Sql on the connection; its values go in as parameters.</summary>
    Public Function Prepara_Comando_ParamentrosNpgSQL(Sql As String, Conexao As NpgsqlConnection) As NpgsqlCommand
        Return New NpgsqlCommand(Sql, Conexao)
    End Function

    Public Sub Fecha_Conexao_NPgSQL()
        If Con IsNot Nothing Then Con.Dispose()
    End Sub

End Class
