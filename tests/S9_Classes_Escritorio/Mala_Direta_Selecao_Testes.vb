Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Mala_Direta_Selecao_Testes

    <Fact>
    Public Sub Todos_os_contatos_com_email_dao_uma_linha_por_contato_com_o_prefixo_e_os_emails_uma_vez_cada()
        Dim Selecao As New Classe_Mala_Direta_Selecao With {.Todos_Os_Contatos = True, .Apenas_Contatos_Com_Email = True, .Prefixo_Nome_Contatos = "Sr."}
        Dim Cliente As New Cli_For With {.Ordem = 7, .Nome = "Loja Azul", .Cidade = "Curitiba", .Estado = "PR", .Endereco = "Rua A", .Numero = "10"}
        Dim Contatos As New List(Of Cli_For_Contatos) From {
            New Cli_For_Contatos With {.Ordem = 1, .Nome = "Ana", .Email = "ana@azul.com"},
            New Cli_For_Contatos With {.Ordem = 2, .Nome = "Bia", .Email = ""},
            New Cli_For_Contatos With {.Ordem = 3, .Nome = "Caio", .Email = "ANA@azul.com"}}

        Dim Linhas = Selecao.Linhas_Cliente(Cliente, Contatos)

        Assert.Equal({"Sr. Ana", "Sr. Caio"}, Linhas.Select(Function(L) L.Nome).ToArray())
        Assert.All(Linhas, Sub(L)
                               Assert.Equal(7, L.Ordem_Cli_For)
                               Assert.Equal("Rua A, 10", L.Endereco)
                           End Sub)
        Assert.Equal("ana@azul.com", Selecao.Juntar_Emails(Linhas))
    End Sub

    ''' <summary>"Com compras" and "Sem compras" count sales: the exits they read leave the quotes out, as the reports do.</summary>
    <Fact>
    Public Sub Com_E_Sem_Compras_Deixam_Os_Orcamentos_De_Fora()
        Dim Orcamento = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Operacao_Saida.Orcamento))
        For Each Selecao In {New Classe_Mala_Direta_Selecao With {.Com_Compras = True, .Data_Com_Compras_Inicial = #3/1/2026#, .Data_Com_Compras_Final = #3/2/2026#},
                             New Classe_Mala_Direta_Selecao With {.Sem_Compras = True, .Data_Sem_Compras = #3/1/2026#}}
            Dim Servidor = Consultas_Traduzidas_Testes.Servidor(Sub() Selecao.Montar_Linhas(S9DbContext.Conectar(Sem_Servidor.Conexao, "")))
            Assert.Contains(Orcamento, Servidor.Valores(Servidor.Comandos.FindIndex(Function(C) C.Contains("[dbo].[Cli_For] AS"))).Values)
        Next
    End Sub

End Class
