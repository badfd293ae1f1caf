Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Frete_Testes

    <Fact>
    Public Sub Faixa_De_Peso_Precisa_De_Peso_Final_Acima_Do_Inicial_Sem_Cruzar_Outra()
        Dim Existentes = {New Frete_Peso With {.Peso_Inicial = 0, .Peso_Final = 10}}
        Classe_Frete_Estado.Valida_Peso(New Frete_Peso With {.Peso_Inicial = 10, .Peso_Final = 20}, Existentes)

        Assert.Equal("O campo 'Peso Final' não pode ser igual a zero. Favor corrigir.", Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Frete_Estado.Valida_Peso(New Frete_Peso With {.Peso_Inicial = 0, .Peso_Final = 0}, {})).Message)
        Assert.Equal("O campo 'Peso Final' não pode ser inferior ao campo 'Peso Inicial'. Favor corrigir.", Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Frete_Estado.Valida_Peso(New Frete_Peso With {.Peso_Inicial = 30, .Peso_Final = 20}, {})).Message)
        Assert.Equal("Peso Inicial", Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Frete_Estado.Valida_Peso(New Frete_Peso With {.Peso_Inicial = 5, .Peso_Final = 15}, Existentes)).Nome_Campo)
    End Sub

    <Fact>
    Public Sub Busca_Lista_So_O_Tipo_De_Transporte_Com_O_Texto_No_Nome_Ou_No_Codigo_Em_Ordem_De_Nome()
        Dim Fretes = {New Frete With {.Ordem = 1, .Codigo = "1", .Nome = "Rápido Sul", .Tipo_Transporte = "T"},
                      New Frete With {.Ordem = 2, .Codigo = "2", .Nome = "Expresso Sul", .Tipo_Transporte = "T", .Inativo = True},
                      New Frete With {.Ordem = 3, .Codigo = "3", .Nome = "Caminhão Sul", .Tipo_Transporte = "P"},
                      New Frete With {.Ordem = 4, .Codigo = "4", .Nome = "Norte Cargas", .Tipo_Transporte = "T"}}.AsQueryable()

        Assert.Equal({2, 1}, Classe_Frete.Filtrar(Fretes, "T", "Sul", False, False, False).Select(Function(F) F.Ordem).ToArray())
        Assert.Equal({1}, Classe_Frete.Filtrar(Fretes, "T", "Sul", True, False, False).Select(Function(F) F.Ordem).ToArray())
        Assert.Equal({4}, Classe_Frete.Filtrar(Fretes, "T", "4", False, False, True).Select(Function(F) F.Ordem).ToArray())
        Assert.Empty(Classe_Frete.Filtrar(Fretes, "T", "Sul", False, False, True))
    End Sub

    <Fact>
    Public Sub Proximo_Codigo_E_O_Maior_Codigo_Numerico_Mais_Um()
        Assert.Equal(1L, Classe_Frete.Proximo_Codigo_Livre({}))
        Assert.Equal(13L, Classe_Frete.Proximo_Codigo_Livre({"3", "12", "A7", Nothing}))
    End Sub

    <Fact>
    Public Sub Estado_Calculado_Por_Peso_Sem_Faixas_Impede_A_Gravacao()
        Dim Com_Faixa As New Frete_Estado With {.Estado = "MG", .Tipo_Calculo = "P"}
        Com_Faixa.Frete_Peso.Add(New Frete_Peso With {.Peso_Final = 10})
        Dim Estados = {New Frete_Estado With {.Estado = "SP", .Tipo_Calculo = "P"}, New Frete_Estado With {.Estado = "RJ", .Tipo_Calculo = "P"},
                       New Frete_Estado With {.Estado = "AC", .Tipo_Calculo = "I"}, Com_Faixa}

        Assert.Equal("RJ", Classe_Frete_Transportadora.Primeiro_Estado_Sem_Pesos(Estados).Estado)
        Assert.Null(Classe_Frete_Transportadora.Primeiro_Estado_Sem_Pesos({Estados(2), Com_Faixa}))
    End Sub

    <Fact>
    Public Sub Cadastro_Da_Transportadora_E_Gravado_Na_Filial_Atual_Com_A_Classe_Exigida_Nas_Configuracoes()
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(Sub()
                                                                Dim Transportadora As New Classe_Transportadora
                                                                Transportadora.Acha1_Frete(5)
                                                                Transportadora.Linha.CNPJ = "11222333000181"
                                                                Transportadora.Gerar_Cli_For(True, 50)
                                                            End Sub, New Dictionary(Of String, IEnumerable) From {
                                                                {"Frete", {New Frete With {.Ordem = 5, .Codigo = "5", .Nome = "Rápido Sul"}}},
                                                                {"Configuracoes_Filtros", {New Configuracoes_Filtros With {.Tela = Classe_Cli_For_Configuracoes.Nome_Tela, .Campo = "OBRIGATORIO_CLASSE_CLIENTE", .Valor = "True"}}}})
        Dim Cadastro = Servidor.Inserida("Cli_For")
        Assert.Equal({"Rápido Sul", "T", "50"}, {Cadastro("Nome"), Cadastro("Tipo"), Cadastro("Codigo")})
        ' The current branch, so a customer search limited to it lists the carrier.
        Assert.Equal(3, Cadastro("Ordem_Filial"))
    End Sub

    <Fact>
    Public Sub Situacao_Do_Transporte_Tem_Os_Codigos_Gravados()
        Assert.Equal("A", JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Situacao_Transporte.Aguardando_Despacho))
        Assert.Equal("P", JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Situacao_Transporte.Parcialmente_Despachado))
        Assert.Equal("D", JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Situacao_Transporte.Despachado))
    End Sub

End Class
