Imports JaltaRio_Classe_Dados

''' <summary>
''' Data class of one table of S9DbContext: the contexts are opened by S9DbContext.Conectar.
''' </summary>
Public Class S9Classe_Dados(Of Entidade As {Class, New})
    Inherits JaltaRioClasse_Dados(Of Entidade, S9DbContext)

    Public Sub New(Conexao As String, Caminho_ArqID As String)
        MyBase.New(Conexao, Caminho_ArqID)
    End Sub

    Public Sub New(DbEntity As S9DbContext)
        MyBase.New(DbEntity)
    End Sub

    Protected Overrides Function Criar_Contexto() As S9DbContext
        Return S9DbContext.Conectar(Conexao, Caminho_ArqID)
    End Function

    ''' <summary>
    ''' Writes the list now, on the calling thread, without raising Gravar_Lista_Concluido.
    ''' </summary>
    Public Sub Gravar_Lista_Sync()
        Salvar(Contexto_Lista, False)
    End Sub

    ''' <summary>
    ''' Searches the rows matching the text (an empty text lists them all) through the data class's own simple
    ''' search (IClasse_Dados_Busca_Simples); a data class without one runs its whole search from the first page.
    ''' </summary>
    Public Overloads Sub Pesquisar(Texto As String)
        Dim Busca_Simples As IClasse_Dados_Busca_Simples = TryCast(Me, IClasse_Dados_Busca_Simples)
        If Busca_Simples Is Nothing Then
            Pesquisar()
        Else
            Busca_Simples.Pesquisar(Texto)
        End If
    End Sub

    ''' <summary>The date and time of the database server.</summary>
    Public Function MSSQL_GetDate() As Date
        Return Contexto_Linha.MSSQL_GetDate()
    End Function

End Class
