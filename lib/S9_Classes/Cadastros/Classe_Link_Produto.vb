Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The product or service shown by the link card of another screen (e.g. an item of a movement): Acha1 reads the
''' register of that key; Habilita_Botoes tells whether the card offers its buttons.
''' </summary>
Public Class Classe_Link_Produto
    Inherits S9Classe_Dados(Of Prod_Serv)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>Whether the card offers its buttons.</summary>
    Public Property Habilita_Botoes As Boolean = True

    ''' <summary>Reads the product of key Ordem.</summary>
    Public Overloads Function Acha1(Ordem As Integer) As Boolean
        Return Acha1(Function(P) P.Ordem = Ordem, Nothing, True)
    End Function

End Class
