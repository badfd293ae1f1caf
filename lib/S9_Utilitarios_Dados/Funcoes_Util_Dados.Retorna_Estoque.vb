Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados

Partial Public Module Funcoes_Util_Dados

    ''' <summary>What Retorna_Estoque read: the stock of the product (of its colour and size, edition, lot or serial).</summary>
    Public Class Retorno_Estoque
        Public Property Estoque_Atual As Decimal
    End Class

    ''' <summary>
    ''' The stock of a product in the branch Ordem_Filial (0: every branch). No table holds stock: it is what the items
    ''' of the movements whose stock was effected brought in (entries) less what they took out (exits). A colour, size,
    ''' edition, lot or serial other than 0 counts only the items of it; the movement Ordem_Movimento_Desconsiderar
    ''' (the one being edited, 0: none) is left out. Services hold no stock.
    ''' </summary>
    Public Function Retorna_Estoque(Ordem_Filial As Integer, Ordem_Prod_Serv As Integer, Tipo As Tipos_Prod_Serv,
                                    Ordem_Tamanho As Integer, Ordem_Cor As Integer, Ordem_Edicao As Integer,
                                    Optional Ordem_Prod_Serv_Lote As Integer = 0, Optional Ordem_Prod_Serv_Serie As Integer = 0,
                                    Optional Ordem_Movimento_Desconsiderar As Integer = 0) As Retorno_Estoque
        If Tipo = Tipos_Prod_Serv.Servico OrElse Tipo = Tipos_Prod_Serv.Servico_Mercadorias_Terceiros Then Return New Retorno_Estoque()
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Return New Retorno_Estoque With {
                .Estoque_Atual = Saldo_Estoque(Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking(), Contexto.Set(Of Movimento)().AsNoTracking(),
                                               Contexto.Set(Of View_Movimento_Prod_Serv_Lote)().AsNoTracking(), Contexto.Set(Of View_Movimento_Prod_Serv_Serie)().AsNoTracking(),
                                               Ordem_Filial, Ordem_Prod_Serv, Ordem_Tamanho, Ordem_Cor, Ordem_Edicao,
                                               Ordem_Prod_Serv_Lote, Ordem_Prod_Serv_Serie, Ordem_Movimento_Desconsiderar)}
        End Using
    End Function

    ''' <summary>
    ''' The entries less the exits of Retorna_Estoque over the rows given, each item with the quantity effected of it (all
    ''' of it, or what was delivered of a future-delivery sale); a lot counts its own quantity, a serial one unit.
    ''' </summary>
    Public Function Saldo_Estoque(Itens As IQueryable(Of View_Movimento_Prod_Serv), Movimentos As IQueryable(Of Movimento),
                                  Lotes As IQueryable(Of View_Movimento_Prod_Serv_Lote), Series As IQueryable(Of View_Movimento_Prod_Serv_Serie),
                                  Ordem_Filial As Integer, Ordem_Prod_Serv As Integer, Ordem_Tamanho As Integer, Ordem_Cor As Integer,
                                  Ordem_Edicao As Integer, Ordem_Prod_Serv_Lote As Integer, Ordem_Prod_Serv_Serie As Integer,
                                  Ordem_Movimento_Desconsiderar As Integer) As Decimal
        Dim Entrada = CStr(Ex_Enumeradores.Ler_Codigo(Tipos_Operacao.Entrada))
        Dim Efetivados = From I In Itens
                         Join M In Movimentos On I.Ordem_Movimento Equals M.Ordem
                         Where I.Ordem_Prod_Serv = Ordem_Prod_Serv AndAlso I.Estoque_Efetivado <> 0 AndAlso Not I.Linha_Excluida AndAlso
                               (Ordem_Filial = 0 OrElse M.Ordem_Filial = Ordem_Filial) AndAlso M.Ordem <> Ordem_Movimento_Desconsiderar AndAlso
                               (Ordem_Tamanho = 0 OrElse I.Ordem_Tamanho = Ordem_Tamanho) AndAlso (Ordem_Cor = 0 OrElse I.Ordem_Cor = Ordem_Cor) AndAlso
                               (Ordem_Edicao = 0 OrElse I.Ordem_Edicao = Ordem_Edicao)
                         Select I.Ordem, Sinal = If(M.Entrada_Saida = Entrada, 1D, -1D), Quantidade = I.Estoque_Efetivado
        If Ordem_Prod_Serv_Lote <> 0 Then
            Return If((From E In Efetivados Join L In Lotes On L.Ordem_Movimento_Prod_Serv Equals E.Ordem
                       Where L.Ordem_Prod_Serv_Lote = Ordem_Prod_Serv_Lote
                       Select CType(E.Sinal * L.Quantidade_Itens, Decimal?)).Sum(), 0D)
        End If
        If Ordem_Prod_Serv_Serie <> 0 Then
            Return If((From E In Efetivados Join S In Series On S.Ordem_Movimento_Prod_Serv Equals E.Ordem
                       Where S.Ordem_Prod_Serv_Serie = Ordem_Prod_Serv_Serie
                       Select CType(E.Sinal, Decimal?)).Sum(), 0D)
        End If
        Return If(Efetivados.Sum(Function(E) CType(E.Sinal * E.Quantidade, Decimal?)), 0D)
    End Function

End Module
