Imports S9_Classes
Imports Xunit

Public Class Exportacao_Web_Testes

    <Fact>
    Public Sub Exportar_Conclui_Sem_Produtos_Nem_Clientes_Exportados()
        Dim Controlador As New Classe_Exportacao_Web
        Dim Resultado As Boolean() = Nothing
        AddHandler Controlador.Concluiu_Exportacao, Sub(Prod_Serv, Cli_For) Resultado = {Prod_Serv, Cli_For}
        Controlador.Exportar()
        Assert.Equal({False, False}, Resultado)
    End Sub

End Class
