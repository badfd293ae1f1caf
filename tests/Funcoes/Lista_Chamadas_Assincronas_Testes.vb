Imports JaltaRio_Funcoes
Imports Xunit

Public Class Lista_Chamadas_Assincronas_Testes

    <Fact>
    Public Sub Cada_Chamada_Decide_Quando_A_Proxima_Comeca()
        Dim Feitas As New List(Of String)
        Dim Pendente As Chamadas_Assincronas_Args = Nothing
        Dim Lista As New Lista_Chamadas_Assincronas
        Lista.Adicionar(Sub() Feitas.Add("sem argumentos"))
        Lista.Adicionar(Sub(e As Chamadas_Assincronas_Args)
                            Feitas.Add("espera")
                            Pendente = e
                        End Sub)
        Lista.Adicionar(Sub(e As Chamadas_Assincronas_Args) Feitas.Add("ultima"))

        Lista.Executar()
        Assert.Equal({"sem argumentos", "espera"}, Feitas.ToArray())

        Pendente.Chamar_Proxima()
        Pendente.Chamar_Proxima()
        Assert.Equal({"sem argumentos", "espera", "ultima"}, Feitas.ToArray())
    End Sub

End Class
