Imports S9_Classe_Dados
Imports S9_Funcoes.Seguranca
Imports Xunit

Public Class Menu_Seguranca_Testes

    ''' <summary>
    ''' "Documentos - Busca" and "Metas de Vendas - Busca" ask for the rights under the names the rights list holds: an
    ''' employee denied them is refused, one with no restriction let in.
    ''' </summary>
    <Fact>
    Public Sub Linhas_Do_Menu_Pedem_Os_Direitos_Pelo_Nome_Da_Lista()
        Dim Menu = Campos_Ligados_Testes.Fonte(IO.Path.Combine("..", "start", "Menu_3_Principal.xaml.vb"))
        For Each Titulo In {"Documentos - Busca", "Metas de Vendas - Busca"}
            Dim Nome = Text.RegularExpressions.Regex.Match(Menu, """" & Titulo & """, ""(\w+)""").Groups(1).Value
            Dim Negado = {New Segurancas With {.Funcionario = 2}}
            Consultas_Traduzidas_Testes.Servidor(Sub() Assert.False(Classe_Segurancas.Consultar_Seguranca(2, Nome, Classe_Segurancas.Tipo_Funcao.Acessar, Nothing, "", False)),
                                                 New Dictionary(Of String, IEnumerable) From {{"Segurancas", Negado}})
            Consultas_Traduzidas_Testes.Servidor(Sub() Assert.True(Classe_Segurancas.Consultar_Seguranca(2, Nome, Classe_Segurancas.Tipo_Funcao.Acessar, Nothing, "", False)))
        Next
    End Sub

End Class
