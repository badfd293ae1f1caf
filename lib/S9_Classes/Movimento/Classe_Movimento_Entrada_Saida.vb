''' <summary>
''' The stock side (entradas e saídas) of a movement whose stock is effected: each product item counts in the stock
''' with the quantity it had when the stock was effected (Estoque_Efetivado).
''' </summary>
Public Class Classe_Movimento_Entrada_Saida

    Private ReadOnly _Controlador_Movimento As Classe_Movimento

    Public Sub New(Controlador_Movimento As Classe_Movimento)
        _Controlador_Movimento = Controlador_Movimento
    End Sub

    ''' <summary>
    ''' Houve_Alteracao: with the stock effected, some product item's quantity is no longer the quantity that counts in
    ''' the stock. Mensagem then tells that the stock must be undone before the quantities change, as the stock would
    ''' no longer match the sale.
    ''' </summary>
    Public Sub Verifica_Alteracao_Quantidade(ByRef Houve_Alteracao As Boolean, ByRef Mensagem As String)
        Houve_Alteracao = False
        Mensagem = Nothing
        Dim Linha = _Controlador_Movimento.Linha
        If Linha Is Nothing OrElse Not Linha.Efetivado_Estoque.GetValueOrDefault() Then Exit Sub
        Dim Alterados = Itens_Alterados(_Controlador_Movimento.Controlador_Itens.Lista_Produtos_Sem_Excluidos)
        If Alterados.Count = 0 Then Exit Sub
        Houve_Alteracao = True
        Mensagem = "A quantidade de " & If(Alterados.Count = 1, "um item foi alterada", Alterados.Count & " itens foi alterada") &
                   " com o estoque efetivado. Desefetive o estoque antes de alterar as quantidades."
    End Sub

    ''' <summary>The items whose quantity differs from the quantity that counts in the stock.</summary>
    Public Shared Function Itens_Alterados(Itens As IEnumerable(Of Movimento_Item)) As List(Of Movimento_Item)
        Return Itens.Where(Function(I) I.Linha_Banco_Dados IsNot Nothing AndAlso I.Quantidade <> I.Linha_Banco_Dados.Estoque_Efetivado).ToList()
    End Function

End Class
