Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Conta_Caderno_Manutencao_Testes

    <Fact>
    Public Sub Manutencao_Busca_Pede_O_Cliente_E_Nao_Da_Desconto_Acima_Do_Valor_Nao_Recebido()
        Dim Controlador As New Classe_Financeiro_Conta_Caderno_Manutencao_v2(Pagar_Receber.Receber, Tela_De_Origem.Manutencao_Contas)
        Assert.Equal("Cliente", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Controlador.Pesquisar(False, False)).Nome_Campo)

        Controlador.Lista_Selecionados = New List(Of View_Financeiro_Contas_Busca_Conta_Caderno) From {New View_Financeiro_Contas_Busca_Conta_Caderno With {.Valor_Base = 50D, .Valor_Pago = 30D}}
        Controlador.Tipo_Baixa = Tipo_Baixa_Conta_Caderno.Desconto
        Controlador.Valor_Baixar = 25D
        Assert.Equal("Valor a Baixar", Assert.Throws(Of Campo_Incorreto)(Sub() Controlador.Validar_Linha()).Nome_Campo)
        Controlador.Valor_Baixar = 20D
        Controlador.Validar_Linha()
    End Sub

End Class
