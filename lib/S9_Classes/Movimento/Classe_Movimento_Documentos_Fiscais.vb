Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The fiscal documents issued for a movement (table Movimento_Documentos_Fiscais): one row per
''' document model ("55" NF-e, "65" NFC-e ...). Pesquisar reads those of a movement.
''' </summary>
Public Class Classe_Movimento_Documentos_Fiscais
    Inherits S9Classe_Dados(Of Movimento_Documentos_Fiscais)

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>Reads the documents of the movement into Lista.</summary>
    Public Overloads Sub Pesquisar(Ordem_Movimento As Integer)
        Executa_Pesquisa(Contexto_Lista.Set(Of Movimento_Documentos_Fiscais)().
                            Where(Function(D) D.Ordem_Movimento = Ordem_Movimento).
                            OrderBy(Function(D) D.Ordem), 1)
    End Sub

    ''' <summary>Whether the movement has a document of the model read by Pesquisar.</summary>
    Public Function Tem_Documento(Modelo As String) As Boolean
        Return Resumo_Documento(Modelo) IsNot Nothing
    End Function

    ''' <summary>The movement's (last) document of the model, or Nothing.</summary>
    Public Function Resumo_Documento(Modelo As String) As Movimento_Documentos_Fiscais
        If Lista Is Nothing Then Return Nothing
        Return Lista.OfType(Of Movimento_Documentos_Fiscais)().LastOrDefault(Function(D) D.Modelo = Modelo)
    End Function

End Class
