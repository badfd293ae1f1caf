Imports System.Text.RegularExpressions
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Retorno_Entrega_Testes

    <Fact>
    Public Sub Retorno_Pede_Data_E_Recebedor_Das_Notas_Entregues()
        Dim Entregue As New View_Movimento_Entrega With {.Sequencia = 1, .Entregue_Para = "Maria"}
        Dim Nao_Entregue As New View_Movimento_Entrega With {.Sequencia = 2, .Motivo = "Cliente ausente"}
        Classe_Transporte_Retorno_Entrega.Validar(Date.Today, {Entregue, Nao_Entregue})
        Classe_Transporte_Retorno_Entrega.Validar(Nothing, {Nao_Entregue})

        Assert.Equal("Data da Entrega", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Transporte_Retorno_Entrega.Validar(Nothing, {Entregue})).Nome_Campo)
        Dim Sem_Recebedor As New View_Movimento_Entrega With {.Sequencia = 3}
        Assert.Equal("Entregue Para", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Transporte_Retorno_Entrega.Validar(Date.Today, {Entregue, Sem_Recebedor})).Nome_Campo)
    End Sub

    ''' <summary>The reason typed (or chosen) on the reason screen, written where its boxes bind, is put on the note; with none the refusal stays on Motivo.</summary>
    <Fact>
    Public Sub Motivo_Digitado_Ou_Escolhido_Vai_Para_A_Nota()
        Dim Retorno As New Classe_Transporte_Retorno_Entrega
        Dim Nota As New View_Movimento_Entrega With {.Sequencia = 102, .Entregue_Para = "Maria"}
        Campos_Ligados_Testes.Escrever(Retorno, Campos_Ligados_Testes.Caminho("Tela_Motivo_Info", "Valor_Outro_Motivo", "Text"), "cliente ausente")
        Retorno.Altera_Para_Nao_Entregue({Nota})
        Assert.Equal("cliente ausente", Nota.Motivo)
        Campos_Ligados_Testes.Escrever(Retorno, Campos_Ligados_Testes.Caminho("Tela_Motivo_Info", "Valor_Motivo_Retorno", "SelectedValue"), "Recusado")
        Retorno.Altera_Para_Nao_Entregue({Nota})
        Assert.Equal("Recusado", Nota.Motivo)
        Dim Sem_Motivo As New Classe_Transporte_Retorno_Entrega
        Assert.Equal("Motivo", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Sem_Motivo.Altera_Para_Nao_Entregue({Nota})).Nome_Campo)
    End Sub

    ''' <summary>The trip's sales read again (on opening and on Restaurar) come as stored, whatever was typed on them.</summary>
    <Fact>
    Public Sub Notas_Lidas_De_Novo_Voltam_Como_Gravadas()
        Dim Linhas As New Dictionary(Of String, IEnumerable) From {{"View_Movimento_Entrega", {New View_Movimento_Entrega With {.Ordem = 5, .Ordem_Transporte = 7, .Sequencia = 101}}}}
        Consultas_Traduzidas_Testes.Servidor(Sub()
                                                 Dim Retorno As New Classe_Transporte_Retorno_Entrega With {.Ordem_Transporte = 7, .Codigo_Motivo = "Ausente"}
                                                 Retorno.Altera_Para_Nao_Entregue(Retorno.Lista_Entregue)
                                                 Retorno.Ordem_Transporte = Retorno.Ordem_Transporte
                                                 Assert.Empty(Retorno.Lista_Nao_Entregue)
                                                 Assert.Null(Retorno.Lista_Entregue.Single().Entregue_Para)
                                             End Sub, Linhas)
    End Sub

    ''' <summary>
    ''' A sale returned not delivered (its reason kept) and put in a vehicle again is written with no reason, so its next
    ''' return lists it to be delivered; the plan read again after the writing is told to the screen (which takes its
    ''' spinner off then).
    ''' </summary>
    <Fact>
    Public Sub Venda_Nao_Entregue_Posta_De_Novo_Num_Veiculo_Perde_O_Motivo()
        Dim Linhas As New Dictionary(Of String, IEnumerable) From {
            {"Movimento_Entrega JOIN", {New Entrega_Da_Venda With {.Ordem = 1, .Ordem_Movimento = 7, .Ordem_Frete = 5, .Sequencia = 102}}},
            {"View_Movimento_Entrega", {New View_Movimento_Entrega With {.Ordem = 3, .Ordem_Movimento = 7, .Motivo = "Cliente ausente"}}},
            {"View_Transporte_Proprio", {New View_Transporte_Proprio With {.Ordem = 9, .Ordem_Frete = 5}}}}
        Dim Erro As Exception = Nothing
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(Sub()
                                                                Dim Plano As New Classe_Transporte_Entrega
                                                                Plano.Acha1_Tela_Entrega(5)
                                                                Dim Lido As New Threading.ManualResetEventSlim
                                                                AddHandler Plano.Gravacao_Ou_Despacho_Concluido, Sub(ex, Despachou)
                                                                                                                     Erro = ex
                                                                                                                     Plano.Atualiza_Veiculos_Disponiveis()
                                                                                                                 End Sub
                                                                AddHandler Plano.Pesquisas_Concluidas, Sub(s, e) Lido.Set()
                                                                Plano.Controlador_Entrega.Lista.Single().Ordem_Transporte = 9
                                                                Plano.Gravar(Plano.Lista_Veiculos_Disponiveis, False)
                                                                Assert.True(Lido.Wait(10000))
                                                            End Sub, Linhas)
        Assert.Null(Erro)
        Dim Motivo = Regex.Match(Servidor.Comandos.First(Function(C) C.StartsWith("UPDATE [dbo].[View_Movimento_Entrega]")), "\[Motivo\] = (@\d+)")
        Assert.True(Motivo.Success)
        Assert.Equal("", Servidor.Atualizada("View_Movimento_Entrega")(Motivo.Groups(1).Value))
    End Sub

    ''' <summary>Each vehicle on the dispatch shows the code and name of its freight and of its driver, read from their registers.</summary>
    <Fact>
    Public Sub Despacho_Mostra_Frete_E_Motorista_Do_Veiculo()
        Dim Linhas As New Dictionary(Of String, IEnumerable) From {
            {"View_Transporte_Proprio", {New View_Transporte_Proprio With {.Ordem = 9, .Ordem_Frete = 5, .Ordem_Responsavel = 8}}},
            {"Frete", {New Frete With {.Ordem = 5, .Codigo = "FR1", .Nome = "Frota Própria"}}},
            {"Funcionarios", {New Funcionarios With {.Ordem = 8, .Codigo = "001", .Nome = "Zé"}}}}
        Consultas_Traduzidas_Testes.Servidor(Sub()
                                                 Dim Despacho As New Classe_Transporte_Despacho
                                                 Despacho.Pesquisar_Sincrono()
                                                 Dim Veiculo = Despacho.Resultados.Cast(Of View_Transporte_Proprio)().Single()
                                                 Assert.Equal({"FR1", "Frota Própria", "001", "Zé"}, {Veiculo.Transportadora_Codigo, Veiculo.Transportadora_Nome, Veiculo.Motorista_Codigo, Veiculo.Motorista_Nome})
                                             End Sub, Linhas)
    End Sub

    Private Class Entrega_Da_Venda
        Inherits Movimento_Entrega
        Public Property Sequencia As Integer
        Public Property Ordem_Cli_For As Integer
    End Class

End Class
