Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class OS_Servicos_Relatorios_Testes

    Private Shared ReadOnly Servicos As Linha_OS_Servico() = {
        New Linha_OS_Servico With {.Numero = "1", .Tecnico = "ANA", .Servico = "1 - FORMATAR", .Quantidade = 1D, .Total = 80D, .Concluido = True},
        New Linha_OS_Servico With {.Numero = "2", .Tecnico = "ANA", .Servico = "1 - FORMATAR", .Quantidade = 2D, .Total = 150D, .Concluido = True},
        New Linha_OS_Servico With {.Numero = "2", .Tecnico = "ANA", .Servico = "2 - LIMPEZA", .Quantidade = 1D, .Total = 30D},
        New Linha_OS_Servico With {.Numero = "3", .Tecnico = "BETO", .Servico = "1 - FORMATAR", .Quantidade = 1D, .Total = 80D}}

    <Fact>
    Public Sub Lista_Os_Servicos_Da_Situacao_Escolhida()
        Assert.Equal({"1", "2"}, Classe_OS_Concluido_N_Concluido_Relatorio.Servicos(Servicos, True).Select(Function(L) L.Numero))
        Assert.Equal({"2 - LIMPEZA", "1 - FORMATAR"}, Classe_OS_Concluido_N_Concluido_Relatorio.Servicos(Servicos, False).Select(Function(L) L.Servico))
        Assert.Equal(4, Classe_OS_Concluido_N_Concluido_Relatorio.Servicos(Servicos, Nothing).Count)
    End Sub

    <Fact>
    Public Sub Sintetico_Soma_Cada_Servico_Na_Sua_Situacao()
        Dim Linhas = Classe_OS_Concluido_N_Concluido_Relatorio.Por_Servico(Servicos)
        Assert.Equal({"Concluído 1 - FORMATAR 3 230", "Não Concluído 1 - FORMATAR 1 80", "Não Concluído 2 - LIMPEZA 1 30"},
                     Linhas.Select(Function(L) L.Situacao & " " & L.Servico & " " & L.Quantidade.ToString("0") & " " & L.Total.ToString("0")))
    End Sub

    <Fact>
    Public Sub Servicos_Executados_Somam_Por_Tecnico()
        Dim Executados = Classe_OS_Concluido_N_Concluido_Relatorio.Servicos(Servicos, True)
        Dim Linha = Classe_Servicos_Executados_Relatorios.Por_Tecnico(Executados).Single()
        Assert.Equal({"ANA", "1 - FORMATAR"}, {Linha.Tecnico, Linha.Servico})
        Assert.Equal({3D, 230D}, {Linha.Quantidade, Linha.Total})
    End Sub

    <Fact>
    Public Sub Servicos_Executados_Pedem_Filial_Existente()
        Dim Relatorio As New Classe_Servicos_Executados_Relatorios
        Assert.Equal("Filial", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Relatorio.Validar()).Nome_Campo)
        Relatorio.Detalhe_Filial.Desabilita_Buscas = True
        Relatorio.Detalhe_Filial.Valor_Chave = "999"
        Assert.Equal("Filial Acesso", Assert.Throws(Of Campo_Incorreto)(Sub() Relatorio.Validar()).Nome_Campo)
    End Sub

End Class
