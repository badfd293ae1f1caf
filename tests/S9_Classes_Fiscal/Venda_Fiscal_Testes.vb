Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Venda_Fiscal_Testes

    <Fact>
    Public Sub Cupom_Da_Venda_Fiscal_So_Se_Totaliza_Com_Itens_Na_Impressora()
        Dim Venda As New Classe_Movimento_Saida_Tela_Saida_Fiscal
        Venda.Linha = New Movimento With {.Entrada_Saida = "S"}
        Assert.Throws(Of Lista_Esta_Vazia)(Sub() Venda.Totaliza_Cupom_Fiscal(0D))

        Dim Item As New Movimento_Item_Saida
        Item.Quantidade = 1D
        Item.Preco_Unitario = 10D
        Venda.Controlador_Itens.Lista_Adiciona_Linha(Item)
        Assert.Throws(Of ImpressoraFiscalException)(Sub() Venda.Totaliza_Cupom_Fiscal(1D))
        Assert.False(Venda.Cupom_Totalizado)
    End Sub

    <Fact>
    Public Sub Danfe_Da_Venda_NFCe_Fiscal_So_Com_NFCe_Emitida()
        Dim Documentos = (New Classe_Movimento_Saida_Tela_Saida_NFCe_Fiscal).Controlador_Documentos_Fiscais
        Documentos.Inicia_Lista_Nao_Editavel({New Movimento_Documentos_Fiscais With {.Modelo = "2D"}})
        Assert.False(Documentos.Tem_Documento("65"))
        Documentos.Inicia_Lista_Nao_Editavel({New Movimento_Documentos_Fiscais With {.Modelo = "65"}}, True)
        Assert.True(Documentos.Tem_Documento("65"))
    End Sub

    <Fact>
    Public Sub Venda_Fiscal_Do_Balcao_Sem_Cupom_Nao_Pede_Para_Cancelar()
        Dim Venda As New Classe_Movimento_Saida_Tela_Saida_Especial_Fiscal(S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento.Saida_ECF)
        Dim Perguntou As Boolean = False
        AddHandler Venda.Antes_Cancela_Cupom_Fiscal, Sub(ByRef Continuar As Boolean) Perguntou = True
        Assert.True(Venda.Cancela_Cupom_Fiscal())
        Assert.False(Perguntou)
    End Sub

End Class
