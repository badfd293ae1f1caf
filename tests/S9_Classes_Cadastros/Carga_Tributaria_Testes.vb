Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Carga_Tributaria_Testes

    ''' <summary>
    ''' The table file gives each NCM/NBS code its rates; a product takes those of its NCM (a service those of its NBS), of
    ''' the branch's state when the table has them, else those for every state; a code with no rates changes nothing.
    ''' </summary>
    <Fact>
    Public Sub Carga_Tributaria_Aplicada_Pelo_Codigo()
        Dim Arquivo = IO.Path.GetTempFileName()
        Try
            IO.File.WriteAllText(Arquivo, "<Cargas>" &
                "<Item Codigo=""0101.21.00"" Tipo=""NCM"" Nacional=""13.45"" Importado=""15.45"" Estadual=""18"" Municipal=""0""/>" &
                "<Item Codigo=""01012100"" Tipo=""NCM"" UF=""sp"" Nacional=""13.45"" Importado=""15.45"" Estadual=""12"" Municipal=""0""/>" &
                "<Item Codigo=""1.0101"" Tipo=""NBS"" Nacional=""10"" Importado=""0"" Estadual=""0"" Municipal=""5""/></Cargas>")
            Dim Cargas = Classe_Carga_Tributaria.Ler_Arquivo(Arquivo)
            Assert.Equal(3, Cargas.Count)
            Assert.Equal("01012100", Cargas(0).Codigo)
            Assert.Equal("SP", Cargas(1).UF)

            Dim Produto As New Prod_Serv With {.Ordem = 1, .Tipo = "P", .Ordem_NCM = 7}
            Dim Servico As New Prod_Serv With {.Ordem = 2, .Tipo = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Tipos_Prod_Serv.Servico)), .Ordem_NBS = 8}
            Dim Sem_Carga As New Prod_Serv With {.Ordem = 3, .Tipo = "P", .Ordem_NCM = 9, .Carga_Tributaria_Estadual = 4D}
            Dim NCMs As New Dictionary(Of Integer, String) From {{7, "0101.21.00"}, {9, "99999999"}}
            Dim NBSs As New Dictionary(Of Integer, String) From {{8, "101.01"}}

            Assert.Equal(2, Classe_Carga_Tributaria.Aplicar_Cargas({Produto, Servico, Sem_Carga}, NCMs, NBSs, Cargas, "RJ"))
            Assert.Equal(13.45D, Produto.Carga_Tributaria_Nacional)
            Assert.Equal(15.45D, Produto.Carga_Tributaria_Importado)
            Assert.Equal(18D, Produto.Carga_Tributaria_Estadual)
            Assert.Equal(5D, Servico.Carga_Tributaria_Municipal)
            Assert.Equal(4D, Sem_Carga.Carga_Tributaria_Estadual)

            Classe_Carga_Tributaria.Aplicar_Cargas({Produto}, NCMs, NBSs, Cargas, "SP")
            Assert.Equal(12D, Produto.Carga_Tributaria_Estadual)
        Finally
            IO.File.Delete(Arquivo)
        End Try
    End Sub

End Class
