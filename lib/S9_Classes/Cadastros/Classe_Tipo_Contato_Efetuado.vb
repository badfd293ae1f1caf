Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' Controller of the kinds of contact made with customers/suppliers (table Tipo_Contato_Efetuado):
''' its search lists the active kinds in name order.
''' </summary>
Public Class Classe_Tipo_Contato_Efetuado
    Inherits S9Classe_Dados(Of Tipo_Contato_Efetuado)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Return Contexto_Pesquisa.Set(Of Tipo_Contato_Efetuado)().Where(Function(T) Not T.Inativo).OrderBy(Function(T) T.Nome)
    End Function

End Class
