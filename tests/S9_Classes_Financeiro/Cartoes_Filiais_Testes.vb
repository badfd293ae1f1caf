Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Cartoes_Filiais_Testes

    Private Shared Function Faixa(Filial As Integer, Minima As Integer, Maxima As Integer, Optional Taxa As Decimal = 0) As Administradoras_Cartao_Filial_Conta
        Return New Administradoras_Cartao_Filial_Conta With {.Ordem_Administradora_Cartao = 1, .Ordem_Filial = Filial, .Parcela_Minima = Minima,
                                                             .Parcela_Maxima = Maxima, .Taxa_Adm = Taxa, .Ordem_Fornecedor = 9, .Ordem_Conta_Bancaria = 4}
    End Function

    <Fact>
    Public Sub Faixas_De_Parcelas_Da_Mesma_Filial_Nao_Se_Sobrepoem()
        Dim Gravadas = {Faixa(1, 1, 1), Faixa(1, 2, 6)}

        Assert.Equal("Parcelas", Assert.Throws(Of Valor_Ja_Esta_na_Lista)(Sub() Classe_Administradora_Cartoes_Filial.Validar(Faixa(1, 6, 10), Gravadas)).Nome_Campo)
        Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Administradora_Cartoes_Filial.Validar(Faixa(1, 9, 7), Gravadas))
        Classe_Administradora_Cartoes_Filial.Validar(Faixa(1, 7, 12), Gravadas)
        Classe_Administradora_Cartoes_Filial.Validar(Faixa(2, 1, 12), Gravadas)
    End Sub

    <Fact>
    Public Sub Cartao_Cobra_Taxa_E_Vence_Pelos_Dias_Da_Faixa_Da_Filial()
        Dim Bloqueada = Faixa(1, 1, 3, 5D)
        Bloqueada.Bloqueado = True
        Dim Parceladas = Faixa(1, 2, 6, 3.5D)
        Parceladas.Valor_Fixo = 0.1D
        Parceladas.Dias_Pagar_Primeira_Parc = 30
        Parceladas.Dias_Pagar_Demais_Parc = 30
        Dim Cartoes As New Classe_Formas_Recebimento_Pagamento_Parcela_Cartao_v2(S9_Ambiente.Enumerador.Financeiro.Pagar_Receber.Receber) With {.Ordem_Filial = 1}
        Cartoes.Detalhe_Cartao.Desabilita_Buscas = True
        Cartoes.Detalhe_Cartao.Valor_Salvar = 1
        Cartoes.Faixas_Cartao = New List(Of Administradoras_Cartao_Filial_Conta) From {Bloqueada, Faixa(1, 1, 1, 2D), Parceladas, Faixa(2, 1, 12, 4D)}

        Cartoes.Valor = 300D
        Cartoes.Quantidade_Parcelas = 3
        Cartoes.Data_Inicial = New Date(2026, 5, 10)
        Cartoes.Adicionar_Cartao()
        Assert.Equal({New Date(2026, 6, 9), New Date(2026, 7, 9), New Date(2026, 8, 8)}, Cartoes.Lista_Formas_Contas.Select(Function(C) C.Data_Vencimento.Value).ToArray())
        Assert.All(Cartoes.Lista_Formas_Contas, Sub(C) Assert.Equal(3.6D, C.Valor_Taxa))

        ' No range of the branch holds seven installments.
        Cartoes.Valor = 70D
        Cartoes.Quantidade_Parcelas = 7
        Assert.Equal("Qtde.", Assert.Throws(Of Campo_Incorreto)(Sub() Cartoes.Adicionar_Cartao()).Nome_Campo)
    End Sub

    <Fact>
    Public Sub Tipo_Escolhido_Na_Lista_E_O_Do_Cartao_E_O_Debito_E_Reconhecido()
        Dim Cartoes As New Classe_Administradora_Cartoes
        Cartoes.Linha = New Administradoras_Cartao With {.Codigo = "11", .Nome = "Debito Onze"}
        Cartoes.Detalhe_Bandeira.Desabilita_Buscas = True
        Cartoes.Detalhe_Bandeira.Valor_Salvar = 1
        Assert.Equal("Tipo", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Cartoes.Validar()).Nome_Campo)

        Campos_Ligados_Testes.Escolher(Cartoes, Cartoes.Lista_Tipos_Cartao, "UC_Cartoes_Geral", "Combo_Tipo_Cartao", "Cartão de Débito")
        Cartoes.Validar()
        ' The screen's SelectionChanged takes the card for a debit one by the code of Tipo_Cartao.Débito.
        Assert.Equal(CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tipo_Cartao.Débito)), Cartoes.Linha.Tipo)
    End Sub

End Class
