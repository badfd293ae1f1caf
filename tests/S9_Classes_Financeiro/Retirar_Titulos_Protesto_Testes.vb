Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Retirar_Titulos_Protesto_Testes

    <Fact>
    Public Sub Retirada_Pede_Titulos_Escolhidos_E_Filial_Habilitada()
        Dim Controlador As New Classe_Financeiro_Contas_Retirar_Titulos_Protesto
        Dim Titulo As New View_Financeiro_Contas_Busca With {.Ordem = 7, .Valor_Total = 120D}
        Controlador.Lista_Contas_Retirar_Protesto.Add(Titulo)
        Controlador.Lista_Contas_Retirar_Protesto.Add(New View_Financeiro_Contas_Busca With {.Ordem = 8, .Valor_Total = 30D})
        Dim Retirar = Function() Controlador.Retirar_Protesto(Controlador.Lista_Contas_Retirar_Protesto, Date.Today).Result

        Assert.Equal(-1, Retirar())
        Controlador.Atualizar_Valor_Contas_Selecionadas({Titulo})
        Assert.Equal(120D, Controlador.Valor_Contas_Selecionadas)
        Assert.Equal(-4, Retirar())
        Controlador.Filial_Busca = New Filiais With {.Nome = "CENTRO", .Bloqueado = True}
        Assert.Equal(-3, Retirar())
        Assert.Contains("CENTRO", Controlador.Retorno_Erro)
    End Sub

    <Fact>
    Public Sub Grupo_Dos_Titulos_Vem_Dos_Escolhidos_Quando_A_Busca_Nao_O_Diz()
        Dim Codigo = Function(Valor As System.Enum) Classe_Financeiro_Contas_Filtros_v2.Codigo(Valor)
        Dim Controlador As New Classe_Financeiro_Contas_Retirar_Titulos_Protesto
        Dim Cartao As New View_Financeiro_Contas_Busca With {.Pagar_Receber = Codigo(Pagar_Receber.Receber), .Tipo = Codigo(Tipos_Conta.Cart_o_de_Cr_dito), .Selecionado = True}
        Controlador.Lista_Contas_Retirar_Protesto.Add(Cartao)
        Assert.Equal(Codigo(Tipos_De_Conta_Grupo.Receber_Cartao_Credito), Controlador.Tipo_Conta)

        Controlador.Lista_Contas_Retirar_Protesto.Add(New View_Financeiro_Contas_Busca With {.Pagar_Receber = Codigo(Pagar_Receber.Receber), .Tipo = Codigo(Tipos_Conta.Boleto), .Selecionado = True})
        Assert.Equal(Codigo(Tipos_De_Conta_Grupo.Receber_Cliente), Controlador.Tipo_Conta)

        Controlador.Lista_Contas_Retirar_Protesto.Add(New View_Financeiro_Contas_Busca With {.Pagar_Receber = Codigo(Pagar_Receber.Pagar), .Selecionado = True})
        Assert.Equal(Codigo(Tipos_De_Conta_Grupo.Parcelamentos), Controlador.Tipo_Conta)
    End Sub

End Class
