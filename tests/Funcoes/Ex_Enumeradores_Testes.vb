Imports JaltaRio_Funcoes
Imports Xunit

Public Class Ex_Enumeradores_Testes

    Public Enum Tipo_Teste
        <Enumerador("P", "Produto", True)> Produto = 0
        <Enumerador("S", "Serviço")> Servico = 1
        Sem_Atributo = 7
    End Enum

    <Fact>
    Public Sub Le_Codigo_Nome_E_Adicional_Do_Atributo_Ou_Do_Membro()
        Assert.Equal("S", Ex_Enumeradores.Ler_Codigo(Tipo_Teste.Servico))
        Assert.Equal("Serviço", Tipo_Teste.Servico.Ler_Nome())
        Assert.Equal(True, Ex_Enumeradores.Ler_Adicional(Tipo_Teste.Produto))
        ' Without the attribute: the number as code, the identifier as name.
        Assert.Equal(7, Ex_Enumeradores.Ler_Codigo(Tipo_Teste.Sem_Atributo))
        Assert.Equal("Sem Atributo", Ex_Enumeradores.Ler_Nome(Tipo_Teste.Sem_Atributo))
    End Sub

    <Fact>
    Public Sub Ler_Item_Acha_O_Membro_Pelo_Codigo_Ou_Pelo_Nome()
        Assert.Equal(Tipo_Teste.Servico, Ex_Enumeradores.Ler_Item(Of Tipo_Teste, String)("S", False))
        Assert.Equal(Tipo_Teste.Servico, Ex_Enumeradores.Ler_Item(Of Tipo_Teste, String)("Serviço", True))
        Assert.Equal(Tipo_Teste.Sem_Atributo, Ex_Enumeradores.Ler_Item(Of Tipo_Teste, Integer)(7))
    End Sub

    <Fact>
    Public Sub Listar_Da_Os_Itens_Do_Combo_Que_O_Filtro_Aceita()
        Dim Lista = Ex_Enumeradores.Listar(Of Tipo_Teste)(GetType(Tipo_Teste), Function(E) E.Codigo.ToString() <> "P")

        Assert.Equal({"Serviço", "Sem Atributo"}, Lista.Select(Function(E) E.Nome).ToArray())
        Assert.Equal(Tipo_Teste.Servico, Lista(0).Valor)
    End Sub

End Class
