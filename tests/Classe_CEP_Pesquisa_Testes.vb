Imports S9_Telas
Imports Xunit

Public Class Classe_CEP_Pesquisa_Testes

    <Fact>
    Public Sub Limpa_Propriedades_Esvazia_E_Avisa_Cada_Campo()
        Dim Cep As New Classe_CEP_Pesquisa With {.Cidade = "Rio de Janeiro", .Estado = "RJ", .Logradouro = "Rua A", .CEP = "20000-000", .Bairro = "Centro"}
        Dim Avisados As New List(Of String)
        AddHandler Cep.PropertyChanged, Sub(s, e) Avisados.Add(e.PropertyName)

        Cep.Limpa_Propriedades()

        Assert.Equal({"Cidade", "Estado", "Logradouro", "CEP", "Bairro"}, Avisados)
        Assert.Equal("", Cep.Cidade & Cep.Estado & Cep.Logradouro & Cep.CEP & Cep.Bairro)
    End Sub

End Class
