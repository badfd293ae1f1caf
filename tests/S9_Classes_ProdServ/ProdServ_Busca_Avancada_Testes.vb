Imports S9_Classes
Imports Xunit

Public Class ProdServ_Busca_Avancada_Testes

    <Fact>
    Public Sub Lista_de_tipos_da_busca_avancada_oferece_produtos_e_servicos_uma_vez_cada_com_os_codigos_que_as_telas_gravam()
        ' The filters are built without reading the stored ones (no database).
        Dim Filtro = DirectCast(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(Classe_ProdServ_Filtros_Avancados)), Classe_ProdServ_Filtros_Avancados)
        Dim Lista = Filtro.Lista_Tipos_Item

        Assert.Equal({"P", "V"}, Lista.Select(Function(E) CStr(E.Codigo)).ToArray())
        Assert.Equal({"Produtos", "Serviços"}, Lista.Select(Function(E) E.Nome).ToArray())
        ' A screen that fixes the search to services stores the code the list's entry carries.
        Dim Servico = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Classe_ProdServ_Filtros_Avancados.Tipo_Item.Serv))
        Assert.Equal("Serviços", Lista.Single(Function(E) CStr(E.Codigo) = Servico).Nome)
    End Sub

    <Fact>
    Public Sub Busca_avancada_aplica_a_observacao_do_filtro()
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(Sub()
                                                                Dim Busca As New Classe_ProdServ_Pesquisa_Avancada
                                                                Busca.Inicializar(Tipo_Busca_Avancada_Prod_Serv.TipoConsulta1, "", True)
                                                                Busca.Controlador_Filtro_Busca_Avancada.Observacao = "urgente"
                                                                Busca.Pesquisar("")
                                                            End Sub)
        Dim Busca_Itens = Servidor.Comandos.FindLastIndex(Function(C) C.Contains("FROM [dbo].[Prod_Serv]"))

        Assert.Contains("[Observacao] LIKE", Servidor.Comandos(Busca_Itens))
        Assert.Contains("%urgente%", Servidor.Valores(Busca_Itens).Values)
    End Sub

End Class
