Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Fiscal_ECF_Testes

    <Fact>
    Public Sub Intervalo_Das_Leituras_Por_Data_Ou_Numero()
        Assert.Equal("Final", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Fiscal_LMF.Validar_Intervalo(True, Date.Today, Nothing, 0, 0)).Nome_Campo)
        Assert.Equal("Final", Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Fiscal_LMF.Validar_Intervalo(True, Date.Today, Date.Today.AddDays(-1), 0, 0)).Nome_Campo)
        Classe_Fiscal_LMF.Validar_Intervalo(True, Date.Today, Date.Today, 0, 0)
        Assert.Equal("Inicial", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Fiscal_LMF.Validar_Intervalo(False, Nothing, Nothing, 0, 5)).Nome_Campo)
        Assert.Equal("Final", Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Fiscal_LMF.Validar_Intervalo(False, Nothing, Nothing, 9, 5)).Nome_Campo)
        Classe_Fiscal_LMF.Validar_Intervalo(False, Nothing, Nothing, 5, 9)
    End Sub

    <Fact>
    Public Sub Arquivo_De_Configuracao_Da_Impressora()
        Dim Dados = Dados_Resposta_ECF.Ler({"Marca=Bematech", "Modelo = MP-4200 FI", "Numero_Serie=BE091210100011223344", "estado=sp", "linha sem valor"})
        Assert.Equal("SP", Dados.Estado)
        Assert.Equal("MP-4200 FI", Dados.Modelo)
        Assert.Equal("BE091210100011223344", Dados.Numero_Serie)
        Assert.Equal(Dados.Numero_Serie, Dados_Resposta_ECF.Ler(Dados.Linhas()).Numero_Serie)
        Assert.Throws(Of ImpressoraFiscalException)(Function() Dados_Resposta_ECF.Ler({"Marca=Bematech"}))
    End Sub

    <Fact>
    Public Sub Parametros_Da_Impressora_Fiscal_Exigem_O_Caixa()
        Dim Controlador As New Classe_Fiscal_Parametros_Fiscal With {.Linha = New S9_Classe_Dados.Parametros_Fiscal}
        Assert.Equal("Caixa", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Controlador.Gravar_Linha()).Nome_Campo)
    End Sub

End Class
