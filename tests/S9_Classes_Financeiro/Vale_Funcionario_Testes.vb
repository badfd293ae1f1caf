Imports System.Collections.ObjectModel
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Vale_Funcionario_Testes

    <Fact>
    Public Sub Vale_Pede_Valor_Vencimento_E_Descricao_E_So_Se_Baixa_Aberto_Com_Descricao()
        Dim Vales As New Classe_Financeiro_Vale_Funcionario
        Vales.Linha = New View_Funcionarios_Vales With {.Valor = 50D}
        Assert.Equal("Vencimento", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Vales.Validar_Linha()).Nome_Campo)
        Vales.Linha.Data_Vencimento = #6/30/2026#
        Assert.Equal("Descrição", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Vales.Validar_Linha()).Nome_Campo)

        Assert.Throws(Of Campo_Incorreto)(Sub() Vales.Pode_Dar_Baixa())
        Vales.Lista_Selecionados = New ObservableCollection(Of View_Funcionarios_Vales)({New View_Funcionarios_Vales With {.Baixado = True}})
        Assert.Equal("Baixado", Assert.Throws(Of Campo_Incorreto)(Sub() Vales.Pode_Dar_Baixa()).Nome_Campo)
        Vales.Lista_Selecionados = New ObservableCollection(Of View_Funcionarios_Vales)({New View_Funcionarios_Vales})
        Vales.Pode_Dar_Baixa()
        Assert.Equal("Descrição", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Vales.Validar_Baixa()).Nome_Campo)
    End Sub

End Class
