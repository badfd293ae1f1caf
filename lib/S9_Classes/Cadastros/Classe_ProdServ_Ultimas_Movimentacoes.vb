Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The last movements of a product in the current branch, newest first, with the stock after each one: the items of
''' the movements whose stock was effected bring it in (entries) or take it out (exits), as Classe_ProdServ_Estoque
''' counts it.
''' </summary>
Public Class Classe_ProdServ_Ultimas_Movimentacoes
    Inherits S9Classe_Dados(Of sp_Prod_Serv_Ultimas_Movimentacoes_Result)

    ''' <summary>The movements of the product Produto.</summary>
    Public Sub New(Produto As Prod_Serv)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Ordem_Prod_Serv = If(Produto Is Nothing, 0, Produto.Ordem)
    End Sub

    Public Property Ordem_Prod_Serv As Integer

    ''' <summary>Lists the movements of the product whose operation name holds Texto (all when blank); raises Pesquisa_Concluida.</summary>
    Public Overloads Sub Pesquisar(Texto As String)
        Dim Produto = Ordem_Prod_Serv
        Dim Filial = Ordem_Filial_Atual()
        Dim Linhas As List(Of sp_Prod_Serv_Ultimas_Movimentacoes_Result)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Linhas = (From I In Contexto.Set(Of View_Movimento_Prod_Serv)()
                      Join M In Contexto.Set(Of Movimento)() On I.Ordem_Movimento Equals M.Ordem
                      Group Join P In Contexto.Set(Of View_Movimento_Pesquisa)() On P.Ordem_Movimento Equals M.Ordem Into Pesquisas = Group
                      From P In Pesquisas.DefaultIfEmpty()
                      Group Join O In Contexto.Set(Of Operacoes)() On O.Ordem Equals P.Ordem_Operacao Into Operacoes = Group
                      From O In Operacoes.DefaultIfEmpty()
                      Where I.Ordem_Prod_Serv = Produto AndAlso Not I.Linha_Excluida AndAlso I.Estoque_Efetivado <> 0 AndAlso M.Ordem_Filial = Filial
                      Select New sp_Prod_Serv_Ultimas_Movimentacoes_Result With {
                          .Ordem = M.Ordem, .Data = M.Data, .Sequencia = M.Sequencia, .Entrada_Saida = M.Entrada_Saida,
                          .Tipo_Operacao = If(O Is Nothing, "", O.Tipo), .Nome_Operacao = If(O Is Nothing, "", O.Nome),
                          .Ordem_Cor = I.Ordem_Cor, .Ordem_Tamanho = I.Ordem_Tamanho, .Qtde_Movimentada = I.Quantidade}).ToList()
        End Using
        Linhas = Com_Estoque_Final(Linhas)
        Texto = If(Texto, "").Trim()
        If Texto <> "" Then Linhas = Linhas.Where(Function(L) If(L.Nome_Operacao, "").IndexOf(Texto, StringComparison.CurrentCultureIgnoreCase) >= 0).ToList()
        Executa_Pesquisa(Linhas.AsQueryable(), 1)
    End Sub

    ''' <summary>
    ''' The movements in date order, each with the stock after it (entries add, exits subtract), returned newest first.
    ''' </summary>
    Public Shared Function Com_Estoque_Final(Linhas As IEnumerable(Of sp_Prod_Serv_Ultimas_Movimentacoes_Result)) As List(Of sp_Prod_Serv_Ultimas_Movimentacoes_Result)
        Dim Entrada = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada))
        Dim Saldo As Decimal = 0
        Dim Ordenadas = Linhas.OrderBy(Function(L) L.Data).ThenBy(Function(L) L.Ordem).ToList()
        For Each Item In Ordenadas
            Saldo += If(Item.Entrada_Saida = Entrada, Item.Qtde_Movimentada, -Item.Qtde_Movimentada)
            Item.Estoque_Final = Saldo
        Next
        Ordenadas.Reverse()
        Return Ordenadas
    End Function

End Class
