Imports System.Xml.Linq
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class NFSe_Testes

    <Fact>
    Public Sub Envio_Em_Lote_Nao_Reenvia_Autorizada_E_Guarda_Os_Erros()
        Dim NFSe As New Classe_Movimento_NFSe
        NFSe.Lista_Selecionada.Add(New View_Movimento_Resumo_NFSe With {.Numero_RPS = 7, .Situacao = "A"})
        NFSe.Lista_Selecionada.Add(New View_Movimento_Resumo_NFSe With {.Numero_RPS = 8, .Situacao = ""})
        NFSe.Enviar_NFSe_Selecionadas()
        Assert.Equal(2, NFSe.Lista_Erros.Count)
        Assert.Equal("RPS 7: A NFS-e já está autorizada.", NFSe.Lista_Erros(0))
        Assert.StartsWith("RPS 8: ", NFSe.Lista_Erros(1))
        Assert.Equal("", NFSe.Mensagem)
    End Sub

    ''' <summary>The rows the server holds for the sale 7 of a service (1 x 150,00) with its NFS-e data (14.01 at 5 %).</summary>
    Private Shared Function Venda_De_Servico() As Dictionary(Of String, IEnumerable)
        Dim Servico = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Tipos_Prod_Serv.Servico))
        Return New Dictionary(Of String, IEnumerable) From {
            {"Movimento", {New Movimento With {.Ordem = 7, .Sequencia = 7}}},
            {"View_Movimento_Prod_Serv", {New View_Movimento_Prod_Serv With {.Ordem_Movimento = 7, .Tipo = Servico, .Nome = "Conserto", .Quantidade = 1, .Preco_Unitario = 150D}}},
            {"Movimento_Dados_NFSe", {New Movimento_Dados_NFSe With {.Ordem_Movimento = 7, .Item_Lista_Servico = "14.01", .Aliquota_ISS = 5D}}}}
    End Function

    ''' <summary>
    ''' The city's service: the RPS of a sale of a service (150,00, ISS 7,50) sent by its controller and its answer asked
    ''' write on the sale's RPS the NFS-e number the city gave (its first, 1) and its verification code, authorised (A).
    ''' </summary>
    <Fact>
    Public Sub RPS_Enviado_Recebe_O_Numero_Da_NFSe()
        NFe_Testes.Na_Pasta_Do_Programa(
            Sub(Pasta)
                Dim Linhas = Venda_De_Servico()
                Dim NFSe As Classe_Movimento_NFSe = Nothing
                Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
                    Sub()
                        S9_Ambiente.Ambiente.Filial_Atual.Instancia = New Filiais With {.Ordem = 3, .CNPJ = "12.345.678/0001-95"}
                        NFSe = New Classe_Movimento_NFSe
                        NFSe.Enviar_NFSe_Movimento(7)
                        Linhas("View_Movimento_Resumo_NFSe") = {NFSe.Item_Selecionado}
                        NFSe.Retorno()
                    End Sub, Linhas)
                Assert.Empty(NFSe.Lista_Erros)
                Assert.Equal({"1", "A"}, {NFSe.Item_Selecionado.Numero_NFSe, NFSe.Item_Selecionado.Situacao})
                Assert.Equal(9, NFSe.Item_Selecionado.Codigo_Verificacao.Length)
                Assert.Contains("1", Servidor.Atualizada("View_Movimento_Resumo_NFSe").Values)
            End Sub)
    End Sub

    ''' <summary>
    ''' The batch lists the service sales waiting for their NFS-e; one, 7 (its RPS 1), sent from it takes the city's answer
    ''' (NFS-e 1, A); sent again from the sale while read as not sent, the city's refusal (E10, the RPS already informed)
    ''' leaves it authorised, with no error.
    ''' </summary>
    <Fact>
    Public Sub NFSe_Enviada_Recebe_A_Resposta_E_Reenviada_Nao_Vira_Erro()
        Assert.Contains("[Movimento_Dados_NFSe]", Consultas_Traduzidas_Testes.Comandos(Sub() Call New Classe_Movimento_NFSe().Atualiza_Lista_NFSe())(0))
        NFe_Testes.Na_Pasta_Do_Programa(
            Sub(Pasta)
                Dim Linhas = Venda_De_Servico()
                Linhas("View_Movimento_Resumo_NFSe") = {New View_Movimento_Resumo_NFSe With {.Ordem = 4, .Ordem_Movimento = 7, .Numero_RPS = 1, .Situacao = ""}}
                Dim Aguardando As New View_Movimento_Resumo_NFSe With {.Ordem_Movimento = 7, .Situacao = ""}
                Consultas_Traduzidas_Testes.Servidor(
                    Sub()
                        S9_Ambiente.Ambiente.Filial_Atual.Instancia = New Filiais With {.Ordem = 3, .CNPJ = "12.345.678/0001-95"}
                        Dim NFSe As New Classe_Movimento_NFSe With {.Item_Selecionado = Aguardando}
                        NFSe.Enviar_NFSe_Selecionadas()
                        Assert.Empty(NFSe.Lista_Erros)
                        Assert.Equal({"1", "1", "A"}, {CStr(Aguardando.Numero_RPS), Aguardando.Numero_NFSe, Aguardando.Situacao})
                        NFSe.Enviar_NFSe_Movimento(7)
                        Assert.Empty(NFSe.Lista_Erros)
                        Assert.Equal({"1", "A"}, {NFSe.Item_Selecionado.Numero_NFSe, NFSe.Item_Selecionado.Situacao})
                    End Sub, Linhas)
            End Sub)
    End Sub

    <Fact>
    Public Sub RPS_E_Montado_Dos_Servicos_Do_Movimento()
        Dim Nota As New View_Movimento_Resumo_NFSe With {.Numero_RPS = 15, .Data_Emissao = New Date(2024, 6, 3)}
        Dim Dados As New Movimento_Dados_NFSe With {.Item_Lista_Servico = "14.01", .Codigo_Tributacao_Municipio = "1401", .Aliquota_ISS = 5D, .ISS_Retido = False}
        Dim Servicos = {New View_Movimento_Prod_Serv With {.Nome = "Conserto", .Quantidade = 1, .Preco_Unitario = 150D},
                        New View_Movimento_Prod_Serv With {.Nome = "Revisão", .Quantidade = 2, .Preco_Unitario = 30D, .Desconto_Valor = 10D}}
        Dim XML = Classe_Movimento_NFSe.Montar_XML_RPS(Nota, Dados, Servicos, New Cli_For With {.Nome = "Cliente", .CPF = "529.982.247-25"}, "12.345.678/0001-95", "3550308")
        Dim N As XNamespace = Classe_Movimento_NFSe.Namespace_ABRASF
        Dim Valor = Function(Nome As String) XML.Descendants(N + Nome).First().Value
        Assert.Equal({"15", "2024-06-03", "200.00", "10.00", "0.0500", "2", "14.01", "Conserto; Revisão", "3550308", "12345678000195", "52998224725"},
                     {Valor("Numero"), Valor("DataEmissao"), Valor("ValorServicos"), Valor("ValorIss"), Valor("Aliquota"), Valor("IssRetido"), Valor("ItemListaServico"),
                      Valor("Discriminacao"), Valor("CodigoMunicipio"), XML.Descendants(N + "Prestador").Descendants(N + "Cnpj").First().Value, Valor("Cpf")})
        Assert.Equal(200D, Nota.Valor_Servicos)
        Assert.Throws(Of InvalidOperationException)(Function() Classe_Movimento_NFSe.Montar_XML_RPS(Nota, New Movimento_Dados_NFSe, Servicos, Nothing, "", ""))
    End Sub

    ''' <summary>
    ''' S1, a service, typed on a sale (1 x 150,00) counts in the sale's services and is saved with its type, so the RPS the
    ''' server's services of the sale give is built with the sale's NFS-e data (14.01 at 5 %): 150,00, ISS 7,50. Right after
    ''' the save the sale's items are those written, as the screens check before opening the NFS-e data.
    ''' </summary>
    <Fact>
    Public Sub Servico_Digitado_Na_Venda_Vai_Ao_RPS()
        Dim Linhas = NFe_Testes.Cadastros_Venda()
        Dim Servico = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Tipos_Prod_Serv.Servico))
        Dim XML As XDocument = Nothing
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Venda = NFe_Testes.Venda_A_C1()
                NFe_Testes.Digitar(Venda, 2, Linhas, Quantidade:=1D, Preco_Unitario:=150D)
                Venda.Gravar()
                Assert.Equal(Venda.Controlador_Itens.Lista_Sem_Excluidos.Count, Venda.Controlador_Itens.Qtde_Original_Itens)
                Assert.Equal({150D, 0D}, {Venda.Linha.Preco_Total_Serv_Sem_Desconto_Somado, Venda.Linha.Preco_Total_Prod_Sem_Desconto_Somado})
                Linhas("Movimento") = {Venda.Linha}
                Linhas("View_Movimento_Prod_Serv") = Venda.Controlador_Itens.Lista.Select(Function(I) I.Linha_Banco_Dados).Where(Function(I) I.Tipo = Servico).ToList()
                Linhas("Movimento_Dados_NFSe") = {New Movimento_Dados_NFSe With {.Ordem_Movimento = Venda.Linha.Ordem, .Item_Lista_Servico = "14.01", .Aliquota_ISS = 5D}}
                XML = XDocument.Parse(New Classe_Movimento_NFSe().Gerar_RPS_Movimento(Venda.Linha.Ordem))
            End Sub, Linhas)
        Assert.Equal(Servico, Servidor.Valores.Single(Function(V) V.ContainsKey("Ordem_Prod_Serv"))("Tipo"))
        Dim N As XNamespace = Classe_Movimento_NFSe.Namespace_ABRASF
        Assert.Equal({"150.00", "7.50"}, {XML.Descendants(N + "ValorServicos").Single().Value, XML.Descendants(N + "ValorIss").Single().Value})
    End Sub

    ''' <summary>
    ''' Two movements in a row on one screen: the NFS-e data opened for the second (its number written on the data row
    ''' held, then given to the controller, as the movement screens do) are new, not the first's item 14.01 and ISS 5 %.
    ''' </summary>
    <Fact>
    Public Sub Cada_Movimento_Tem_Os_Seus_Dados_Da_NFSe()
        Dim Linhas As New Dictionary(Of String, IEnumerable) From {{"Movimento_Dados_NFSe", {New Movimento_Dados_NFSe With {.Ordem = 4, .Ordem_Movimento = 1, .Item_Lista_Servico = "14.01", .Aliquota_ISS = 5D}}}}
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Movimento As New Classe_Movimento_Saida_Tela_Saida(True)
                Movimento.Linha = New Movimento With {.Ordem = 1}
                Movimento.Linha_Nova = False
                Dim Dados = Movimento.Controlador_Dados_NFSe
                Assert.Equal("14.01", Dados.Linha.Item_Lista_Servico)
                Movimento.Linha = New Movimento With {.Ordem = 2}
                Linhas("Movimento_Dados_NFSe") = New List(Of Movimento_Dados_NFSe)
                Dados.Linha.Ordem_Movimento = Movimento.Linha.Ordem
                Dados.Ordem_Movimento = Movimento.Linha.Ordem
                Assert.Equal({0, 2}, {Dados.Linha.Ordem, Dados.Linha.Ordem_Movimento})
                Assert.Null(Dados.Linha.Item_Lista_Servico)
            End Sub, Linhas)
    End Sub

End Class
