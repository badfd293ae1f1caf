Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Manutencao_FCI_Testes

    <Fact>
    Public Sub FCI_Fora_Do_Formato_Nao_E_Gravada()
        Dim Controlador As New Classe_Prod_Serv_FCI_Manutencao
        Controlador.Controlador_FCI.Inicia_Lista_Nao_Editavel({New Prod_Serv_FCI With {.FCI = "B01F70AF-10BF-4B1F-848C-65FF57F616FE"},
                                                               New Prod_Serv_FCI With {.FCI = "b01f70af-10bf"}})
        Controlador.Salvar_FCI()
        Assert.StartsWith("A FCI ""b01f70af-10bf"" não tem o formato", Controlador.Controlador_FCI.Mensagem_Erro)
    End Sub

End Class
