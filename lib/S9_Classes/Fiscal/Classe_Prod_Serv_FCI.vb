Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>The FCI numbers (import content sheets) of the products (table Prod_Serv_FCI), with the imported share each states.</summary>
Public Class Classe_Prod_Serv_FCI
    Inherits S9Classe_Dados(Of Prod_Serv_FCI)

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>Reads the product's most recent FCI into Linha; False when the product has none.</summary>
    Public Function Acha1_FCI_Recente(Ordem_Prod_Serv As Integer) As Boolean
        Dim Ordem As Integer
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Ordem = Contexto.Set(Of Prod_Serv_FCI)().Where(Function(F) F.Ordem_Prod_Serv = Ordem_Prod_Serv AndAlso F.FCI <> "").
                        OrderByDescending(Function(F) F.Data).ThenByDescending(Function(F) F.Ordem).Select(Function(F) F.Ordem).FirstOrDefault()
        End Using
        Return Ordem <> 0 AndAlso Acha1(CLng(Ordem), Nothing, True)
    End Function

End Class
