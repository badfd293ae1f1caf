Imports S9_Classe_Dados

''' <summary>
''' The items of a movement of the purchase (entry) screen. An item of a product whose register names its
''' suppliers, none of them the entry's supplier, is let in with a warning (Alertar_Fornecedor_Diferente).
''' </summary>
Public Class Classe_Movimento_Item_Entrada_Tela_Entrada
    Inherits Classe_Movimento_Item(Of Movimento_Item_Entrada)

    ''' <summary>The product checked does not belong to the entry's supplier.</summary>
    Public Event Alertar_Fornecedor_Diferente()

    Public Overrides Sub Validar_Item(Item As Movimento_Item, Optional Verificar_Quantidade As Boolean = True)
        MyBase.Validar_Item(Item, Verificar_Quantidade)
        Dim Fornecedor = If(Controlador_Movimento Is Nothing OrElse Controlador_Movimento.Linha Is Nothing, 0, Controlador_Movimento.Linha.Ordem_Cli_For)
        Dim Produto = Item.Linha_Banco_Dados.Ordem_Prod_Serv.GetValueOrDefault()
        If Fornecedor = 0 OrElse Produto = 0 Then Exit Sub
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, S9_Ambiente.Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Fornecedores = Contexto.Set(Of Prod_Serv_Fornecedores)().Where(Function(F) F.Ordem_Prod_Serv = Produto).Select(Function(F) F.Ordem_Cli_For).ToList()
            If Fornecedor_Diferente(Fornecedores, Fornecedor) Then RaiseEvent Alertar_Fornecedor_Diferente()
        End Using
    End Sub

    ''' <summary>Whether the product's suppliers are named and the supplier is not among them.</summary>
    Public Shared Function Fornecedor_Diferente(Fornecedores_Produto As ICollection(Of Integer), Fornecedor As Integer) As Boolean
        Return Fornecedores_Produto.Count > 0 AndAlso Not Fornecedores_Produto.Contains(Fornecedor)
    End Function

End Class
