Imports System.IO
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Arquivo_FCI_Testes

    <Fact>
    Public Sub Arquivo_Gerado_Traz_A_Ficha_Do_Produto_E_As_Contagens()
        Dim Anterior = Ambiente.Filial_Atual.Instancia
        Dim Pasta = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Directory.CreateDirectory(Pasta)
        Try
            Ambiente.Filial_Atual.Instancia = New Filiais With {.CNPJ = "11.222.333/0001-81", .Nome = "LOJA", .IE = "123", .Endereco = "RUA A", .Numero = "10",
                                                                .CEP = "01000-000", .Cidade = "SAO PAULO", .UF = "SP"}
            Dim Controlador As New Classe_Arquivo_FCI_Gerar With {.Destino_Arquivo = Pasta}
            Controlador.Controlador_Gerar_FCI.Lista_Filtrada.Add(New View_Prod_Serv_Gerar_FCI_Externo With {.Ordem = 1, .Codigo = "001", .Nome = "PRODUTO",
                                                                  .Codigo_NCM = "8471.30.12", .Unidade = "UN", .Preco_Venda = 200D, .FCI_Valor = 50D})
            Dim Linhas = File.ReadAllLines(Controlador.Gerar_Arquivo_FCI())
            Assert.Equal("0000|11222333000181|LOJA|1.0", Linhas(0))
            Assert.Equal("0990|3", Linhas(2))
            Assert.Equal("5020|PRODUTO|84713012|001||UN|200,00|50,00|25,00", Linhas(4))
            Assert.Equal("5990|3", Linhas(5))
            Assert.Contains("9900|9900|10", Linhas)
            Assert.Equal("9990|13", Linhas(17))
            Assert.Equal("9999|19", Linhas(18))
        Finally
            Ambiente.Filial_Atual.Instancia = Anterior
            Directory.Delete(Pasta, True)
        End Try
    End Sub

    <Fact>
    Public Sub Produto_De_Origem_Sem_FCI_Nao_Entra_Na_Lista()
        Dim Controlador As New Classe_Arquivo_FCI_Gerar
        Controlador.Controlador_Produtos.Linha = New Prod_Serv With {.Ordem = 5, .Origem = 1}
        Dim Erro = Assert.Throws(Of Campo_Incorreto)(Sub() Controlador.Adicionar_Produto())
        Assert.Equal("Origem", Erro.Nome_Campo)
    End Sub

    <Fact>
    Public Async Function Arquivo_Sem_Numero_De_FCI_Nao_E_Retorno() As Threading.Tasks.Task
        Dim Arquivo = Path.GetTempFileName()
        Try
            File.WriteAllLines(Arquivo, {"0000|11222333000181|LOJA|1.0", "5020|PRODUTO|84713012|001||UN|200,00|50,00|25,00"})
            Dim Controlador As New Classe_Arquivo_FCI_Retorno With {.Caminho_Arquivo = Arquivo}
            Assert.Contains("não é um retorno", Await Controlador.Carregar_Arquivo_Retorno())
        Finally
            File.Delete(Arquivo)
        End Try
    End Function

End Class
