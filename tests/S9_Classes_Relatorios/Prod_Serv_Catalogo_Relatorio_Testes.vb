Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Prod_Serv_Catalogo_Relatorio_Testes

    Private Shared Function Produto(Ordem As Integer, Nome As String, Classe As Integer, Optional Bloqueado As Boolean = False, Optional Inativo As Boolean = False, Optional EAN As String = Nothing) As Prod_Serv
        Return New Prod_Serv With {.Ordem = Ordem, .Codigo = CStr(Ordem), .Nome = Nome, .Ordem_Classe = Classe, .Bloqueado_Venda = Bloqueado, .Inativo = Inativo, .Cod_Fornec6 = EAN}
    End Function

    <Fact>
    Public Sub Lista_Os_Produtos_Da_Classe_A_Vender_Com_O_Preco_Da_Tabela()
        Dim Produtos = {Produto(1, "BROCA", 3, EAN:="7890000000017"), Produto(2, "ARAME", 3, Bloqueado:=True), Produto(3, "COLA", 4),
                        Produto(4, "DISCO", 3, Inativo:=True), Produto(5, "ESTOPA", 3)}
        Dim Precos = {New Prod_Serv_Precos With {.Ordem_Prod_Serv = 1, .Ordem_Tabela_Preco = 1, .Preco = 10.5D},
                      New Prod_Serv_Precos With {.Ordem_Prod_Serv = 1, .Ordem_Tabela_Preco = 2, .Preco = 12D},
                      New Prod_Serv_Precos With {.Ordem_Prod_Serv = 2, .Ordem_Tabela_Preco = 1, .Preco = 3D}}
        Dim Catalogo As New Classe_Prod_Serv_Catalogo_Relatorio With {.Ordem_Tabela_Preco = 1, .Tipo_Rel = Tipo_Relatorio_Prod_Serv_Catalogo_Tipo_Relatorio.Vender}
        Catalogo.Detalhe_Classe.Desabilita_Buscas = True
        Catalogo.Detalhe_Classe.Valor_Salvar = 3

        Dim Lista = Catalogo.Consultar(Produtos.AsQueryable(), Precos.AsQueryable(), New Prod_Serv_Fornecedores() {}.AsQueryable(), New Prod_Serv_Fotos() {}.AsQueryable())

        Assert.Equal({"BROCA 10.50 7890000000017", "ESTOPA 0.00 5"}, Lista.Select(Function(L) L.Nome & " " & L.Preco.ToString("0.00", Globalization.CultureInfo.InvariantCulture) & " " & L.Codigo_Barras))
    End Sub

    <Fact>
    Public Sub Sem_Tabela_De_Preco_Recusa_Nomeando_O_Campo()
        Dim Erro = Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Call New Classe_Prod_Serv_Catalogo_Relatorio().Pesquisar_Catalogo().GetAwaiter().GetResult())
        Assert.Equal("Tabela de Preço", Erro.Nome_Campo)
    End Sub

End Class
