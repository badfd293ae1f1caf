Imports System.Data.SqlClient

Partial Public Module Ambiente

    ''' <summary>
    ''' Date and time of the database server, so that every computer stamps the same clock. Offline
    ''' (or with no connection set) it is this computer's clock.
    ''' </summary>
    Public ReadOnly Property Data_Servidor As Date
        Get
            If Banco_Dados.Base_OffLine OrElse String.IsNullOrEmpty(Banco_Dados.Conexao_Shop9) Then Return Date.Now
            Using Conexao As New SqlConnection(Banco_Dados.Conexao_Shop9)
                Using Comando As New SqlCommand("SELECT GETDATE()", Conexao)
                    Conexao.Open()
                    Return CDate(Comando.ExecuteScalar())
                End Using
            End Using
        End Get
    End Property

End Module
