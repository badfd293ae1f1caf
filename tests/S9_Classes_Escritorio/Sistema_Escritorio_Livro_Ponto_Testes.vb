Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Sistema_Escritorio_Livro_Ponto_Testes

    <Fact>
    Public Sub Horarios_Sao_HH_mm_E_Saida_Nao_Antecede_Entrada()
        Classe_Livro_Ponto.Valida_Horarios(New Livro_Ponto With {.Entrada_Manha = "08:00", .Saida_Manha = "12:00", .Entrada_Tarde = "13:00"})

        Dim Invertido As New Livro_Ponto With {.Entrada_Tarde = "13:30", .Saida_Tarde = "13:00"}
        Assert.Equal("Saida_Tarde", Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Livro_Ponto.Valida_Horarios(Invertido)).Nome_Campo)

        Dim Invalido As New Livro_Ponto With {.Entrada_Noite = "25:10"}
        Assert.Equal("Entrada_Noite", Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Livro_Ponto.Valida_Horarios(Invalido)).Nome_Campo)
    End Sub

    <Fact>
    Public Sub Senha_Guardada_Protegida_Confere_So_Com_A_Senha_Certa()
        Dim Guardada = JaltaRio_Funcoes.Extensoes_Criptografia_Shop8.Criptografa_Texto2("ponto123")
        Assert.True(Classe_Login.Senha_Confere(Guardada, "ponto123"))
        Assert.False(Classe_Login.Senha_Confere(Guardada, "ponto124"))
        Assert.False(Classe_Login.Senha_Confere("", "ponto123"))
    End Sub

    <Fact>
    Public Sub Outro_Dia_Sem_Registro_Grava_Uma_Linha_Do_Funcionario()
        Dim Linhas As New Dictionary(Of String, IEnumerable) From {{"Livro_Ponto", {New Livro_Ponto With {.Ordem = 7, .Ordem_Funcionario = 5, .Ordem_Filial = 3, .Data = #3/10/2026#, .Entrada_Manha = "08:00"}}}}
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(Sub()
                                                                S9_Ambiente.Ambiente.Banco_Dados.Base_OffLine = True
                                                                Dim Ponto As New Classe_Livro_Ponto("A")
                                                                S9_Ambiente.Ambiente.Banco_Dados.Base_OffLine = False
                                                                Ponto.Detalhe_Funcionario.Desabilita_Buscas = True
                                                                Ponto.Detalhe_Funcionario.Valor_Salvar = 5
                                                                Ponto.Linha = New Livro_Ponto With {.Data = #3/10/2026#}
                                                                Ponto.Pesquisar()
                                                                Ponto.Linha.Data = #3/11/2026#
                                                                Linhas.Clear()
                                                                Ponto.Pesquisar()
                                                                Ponto.Linha.Entrada_Manha = "09:00"
                                                                Ponto.Gravar_Linha(False)
                                                            End Sub, Linhas)
        Assert.Equal(5, Servidor.Inserida("Livro_Ponto")("Ordem_Funcionario"))
        Assert.Single(Servidor.Comandos, Function(C) C.StartsWith("INSERT [dbo].[Livro_Ponto]("))
    End Sub

End Class
