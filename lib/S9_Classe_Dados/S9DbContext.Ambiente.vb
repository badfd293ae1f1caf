Imports S9_Ambiente

Partial Public Class S9DbContext

    ''' <summary>
    ''' A context on the main database of the program (Ambiente.Banco_Dados).
    ''' </summary>
    Public Sub New()
        Me.New(Conexao)
        Caminho_ArqID = Ambiente.Banco_Dados.Caminho_ArqID
    End Sub

    ''' <summary>The connection string of the main database.</summary>
    Public Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    ''' <summary>
    ''' A context on the main (online) database, even while the program works offline.
    ''' </summary>
    Public Shared Function Conectar_S9_Real() As S9DbContext
        Return Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Function

End Class
