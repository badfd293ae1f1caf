Imports System.Data.Entity.Infrastructure
Imports JaltaRio_Classe_Dados.Excecoes

''' <summary>
''' What the data classes share whatever their row type: the reading of the refusals of the
''' database.
''' </summary>
Public Module JaltaRioClasse_Dados

    ' SQL Server error numbers translated into the exceptions of this library.
    Private Const SQL_Chave_Primaria_Duplicada As Integer = 2627
    Private Const SQL_Indice_Unico_Duplicado As Integer = 2601
    Private Const SQL_Referencia_Violada As Integer = 547

    ''' <summary>
    ''' The exception of this library that stands for a failed write.
    ''' </summary>
    Public Function Traduz_Falha(Falha As DbUpdateException, Exclusao As Boolean) As Exception
        Dim Erro_SQL As SqlClient.SqlException = Nothing
        Dim Atual As Exception = Falha
        While Atual IsNot Nothing AndAlso Erro_SQL Is Nothing
            Erro_SQL = TryCast(Atual, SqlClient.SqlException)
            Atual = Atual.InnerException
        End While

        Dim Detalhe = If(Erro_SQL IsNot Nothing, Erro_SQL.Message, Falha.GetBaseException.Message)
        Dim Numero = If(Erro_SQL IsNot Nothing, Erro_SQL.Number, 0)

        If Numero = SQL_Chave_Primaria_Duplicada OrElse Numero = SQL_Indice_Unico_Duplicado Then
            Return New Chave_Duplicada(Chave_Duplicada.Frase_Geral & Environment.NewLine & Detalhe, Falha)
        End If
        If Exclusao AndAlso Numero = SQL_Referencia_Violada Then
            Return New Falha_Exclusao(Falha_Exclusao.Frase_Geral & Environment.NewLine & Detalhe, Falha)
        End If
        Return New Falha_Insercao("Não foi possível gravar o registro." & Environment.NewLine & Detalhe, Falha)
    End Function
End Module
