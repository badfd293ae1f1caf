Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Busca_Cheques_Carnes_Testes

    <Fact>
    Public Sub Cheques_E_Carnes_Lidos_Buscam_So_As_Suas_Contas()
        Dim Chave As String = "237000120180001254000000123456"
        Dim Contas = {
            New Financeiro_Contas With {.Ordem = 2, .Cheque_Chave_Unica = Chave},
            New Financeiro_Contas With {.Ordem = 3, .Cheque_Chave_Unica = "341000120180001254000000999999"},
            New Financeiro_Contas With {.Ordem = 15}}.AsQueryable()
        Dim Filtro As New Classe_Financeiro_Contas_Filtros_v2
        Filtro.Lista_Cheques_Carnes.AddRange({Chave, "15"})

        Assert.Equal({2, 15}, Filtro.Aplicar(Contas).Select(Function(C) C.Ordem).OrderBy(Function(O) O).ToArray())
    End Sub

End Class
