Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Mensagens_Testes

    Private Shared Function Original() As View_Mensagens
        Dim Mensagem As New View_Mensagens With {.Ordem = 10, .Ordem_Funcionario = 2, .Assunto = "Estoque", .Texto_RTF = "texto"}
        Mensagem.View_Mensagens_Funcionarios.Add(New View_Mensagens_Funcionarios With {.Ordem_Funcionario = 2, .Apelido = "ANA", .Pasta = "Enviadas"})
        Mensagem.View_Mensagens_Funcionarios.Add(New View_Mensagens_Funcionarios With {.Ordem_Funcionario = 9, .Apelido = "RUI", .Pasta = "Meu E-mail"})
        Return Mensagem
    End Function

    <Fact>
    Public Sub Resposta_Vai_Ao_Remetente_Resposta_A_Todos_Aos_Outros_E_Encaminhar_A_Ninguem()
        Dim Controlador As New Classe_Mensagens

        Dim Resposta = Controlador.Prepara_Resposta_Encaminhada(Classe_Mensagens.Tipo_Nova_Mensagem.RESPOSTA, Original())
        Assert.Equal("RE: Estoque", Resposta.Assunto)
        Assert.Equal({2}, Resposta.NView_Mensagens_Funcionarios.Select(Function(C) C.Ordem_Funcionario))

        Dim Todos = Controlador.Prepara_Resposta_Encaminhada(Classe_Mensagens.Tipo_Nova_Mensagem.RESPONDER_TODOS, Original())
        Assert.Equal({2, 9}, Todos.NView_Mensagens_Funcionarios.Select(Function(C) C.Ordem_Funcionario))

        Dim Encaminhada = Controlador.Prepara_Resposta_Encaminhada(Classe_Mensagens.Tipo_Nova_Mensagem.ENCAMINHAR, Original())
        Assert.Equal("ENC: Estoque", Encaminhada.Assunto)
        Assert.Equal("texto", Encaminhada.Texto_RTF)
        Assert.Empty(Encaminhada.NView_Mensagens_Funcionarios)
    End Sub

    <Fact>
    Public Sub Enviar_Sem_Destinatario_Ou_Sem_Assunto_Recusa()
        Dim Controlador As New Classe_Mensagens
        Dim Sem_Destinatario = Controlador.Prepara_Nova_Mensagem()
        Sem_Destinatario.Assunto = "Oi"
        Dim Erro = Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco)(Sub() Controlador.Enviar_Mensagem(Sem_Destinatario))
        Assert.Equal("Para", Erro.Nome_Campo)

        Dim Sem_Assunto = Controlador.Prepara_Nova_Mensagem()
        Sem_Assunto.NView_Mensagens_Funcionarios.Add(New View_Mensagens_Funcionarios With {.Ordem_Funcionario = 9})
        Erro = Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco)(Sub() Controlador.Enviar_Mensagem(Sem_Assunto))
        Assert.Equal("Assunto", Erro.Nome_Campo)

        ' The writing screen sends its row through Gravar_Linha, which also wants the text.
        Dim Sem_Texto = Controlador.Prepara_Nova_Mensagem()
        Sem_Texto.Assunto = "Oi"
        Sem_Texto.NView_Mensagens_Funcionarios.Add(New View_Mensagens_Funcionarios With {.Ordem_Funcionario = 9})
        Controlador.Linha = Sem_Texto
        Erro = Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco)(Sub() Controlador.Gravar_Linha())
        Assert.Equal("Mensagem", Erro.Nome_Campo)
    End Sub

    <Fact>
    Public Sub Manutencao_Apaga_O_Que_A_Regra_Nao_Mantem()
        Dim Controlador As New Classe_Mensagens
        Dim Mensagens = {New View_Mensagens With {.Ordem = 1, .Data_Envio = New Date(2026, 3, 1)},
                         New View_Mensagens With {.Ordem = 2, .Data_Envio = New Date(2026, 3, 9)},
                         New View_Mensagens With {.Ordem = 3, .Data_Envio = New Date(2026, 3, 10)}}
        Dim Hoje = New Date(2026, 3, 10)

        Controlador.Check_Quantidade = True
        Controlador.Quantidade_Mensagens_Manter = 2
        Assert.Equal({1}, Controlador.Mensagens_A_Apagar(Mensagens, Hoje))

        Controlador.Check_Quantidade = False
        Controlador.Check_Dias = True
        Controlador.Quantidade_Dias_Manter = 1
        Assert.Equal({2, 1}, Controlador.Mensagens_A_Apagar(Mensagens, Hoje))

        Controlador.Check_Dias = False
        Controlador.Check_Periodo = True
        Controlador.Data_Inicio_Manter = New Date(2026, 3, 1)
        Controlador.Data_Fim_Manter = New Date(2026, 3, 9)
        Assert.Equal({3}, Controlador.Mensagens_A_Apagar(Mensagens, Hoje))

        ' The upkeep screen's options add up: what any of them keeps stays (the newest one, and the 1st of March).
        Controlador.Check_Quantidade = True
        Controlador.Quantidade_Mensagens_Manter = 1
        Controlador.Data_Fim_Manter = New Date(2026, 3, 1)
        Assert.Equal({2}, Controlador.Mensagens_A_Apagar(Mensagens, Hoje))

        ' No option marked, or Check_Tudo: nothing is kept.
        Controlador.Check_Quantidade = False
        Controlador.Check_Periodo = False
        Assert.Equal({3, 2, 1}, Controlador.Mensagens_A_Apagar(Mensagens, Hoje))
        Controlador.Check_Periodo = True
        Controlador.Check_Tudo = True
        Assert.Equal({3, 2, 1}, Controlador.Mensagens_A_Apagar(Mensagens, Hoje))
    End Sub

    ''' <summary>The upkeep refuses a keep box ticked with no number, whatever other box holds one; none ticked keeps nothing.</summary>
    <Fact>
    Public Sub Manutencao_Recusa_Opcao_De_Manter_Marcada_Sem_Numero()
        Dim Controlador As New Classe_Mensagens With {.Selecionado_Lista_Pastas = New Classe_Mensagens.Pasta_Gerenciador With {.Pasta = "Recebidas"},
                                                      .Check_Quantidade = True, .Quantidade_Mensagens_Manter = 10, .Check_Dias = True, .Quantidade_Dias_Manter = 0}
        Dim Erro = Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco)(Sub() Controlador.Valida_Campos_Gerenciador())
        Assert.Equal("Dias a manter", Erro.Nome_Campo)

        Controlador.Quantidade_Dias_Manter = 30
        Controlador.Valida_Campos_Gerenciador()
        Controlador.Check_Quantidade = False
        Controlador.Check_Dias = False
        Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco)(Sub() Controlador.Valida_Campos_Gerenciador())
        Controlador.Check_Tudo = True
        Controlador.Valida_Campos_Gerenciador()
    End Sub

    <Fact>
    Public Sub A_Grade_Das_Mensagens_Recebe_Uma_Vista_Nova_A_Cada_Lista_Pesquisada()
        Dim Controlador As New Classe_Mensagens
        Dim Avisos As New List(Of String)
        AddHandler Controlador.PropertyChanged, Sub(s, e) Avisos.Add(e.PropertyName)
        Controlador.Inicia_Lista_Nao_Editavel({New View_Mensagens With {.Ordem = 1}, New View_Mensagens With {.Ordem = 2}})
        Assert.Contains("Lista_Mensagens", Avisos)
    End Sub

End Class
