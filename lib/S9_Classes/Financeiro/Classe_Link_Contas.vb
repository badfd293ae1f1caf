Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>The data of a bank account shown from a link (its Linha, read by Acha1).</summary>
Public Class Classe_Link_Contas
    Inherits S9Classe_Dados(Of Contas_Bancarias)

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

End Class
