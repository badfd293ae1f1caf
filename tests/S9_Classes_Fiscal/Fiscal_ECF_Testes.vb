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

    ''' <summary>The state the printer's file gives is read as a state and written in the installation's parameters.</summary>
    <Fact>
    Public Sub Estado_Da_Impressora_E_Gravado_Nos_Parametros()
        Dim Geral = S9_Ambiente.Ambiente.Fiscal.Geral.Instancia
        S9_Ambiente.Ambiente.Fiscal.Geral.Instancia = New S9_Ambiente.Ambiente.Fiscal.Geral
        Try
            Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
                Sub()
                    Dim Dados = Dados_Resposta_ECF.Ler({"Marca=Bematech", "Modelo=MP-4200 FI", "Numero_Serie=BE091210100011223344", "Estado=SP"})
                    Dim Config As New Classe_Fiscal_Grava_Config_Filial_Somente_Cadastro With {
                        .Estado = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Item(Of S9_Ambiente.Enumerador.Estados, String)(Dados.Estado, False)}
                    Config.Detalhe_Filial.Desabilita_Buscas = True
                    Config.Detalhe_Filial.Valor_Salvar = 3
                    Config.Gravar_Parâmetros().Wait()
                End Sub)
            Assert.Equal("SP", Servidor.Valores.Last()("Estado"))
            Assert.Equal("SP", S9_Ambiente.Ambiente.Fiscal.Geral.Instancia.Estado)
        Finally
            S9_Ambiente.Ambiente.Fiscal.Geral.Instancia = Geral
        End Try
    End Sub

    <Fact>
    Public Sub Parametros_Da_Impressora_Fiscal_Exigem_O_Caixa()
        Dim Controlador As New Classe_Fiscal_Parametros_Fiscal With {.Linha = New S9_Classe_Dados.Parametros_Fiscal}
        Assert.Equal("Caixa", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Controlador.Gravar_Linha()).Nome_Campo)
    End Sub

    ''' <summary>With none written, the screen opens on new parameters of the branch; written, they are the installation's.</summary>
    <Fact>
    Public Sub Parametros_Da_Impressora_Fiscal_Sem_Nenhum_Gravado()
        Dim Geral = S9_Ambiente.Ambiente.Fiscal.Geral.Instancia
        S9_Ambiente.Ambiente.Fiscal.Geral.Instancia = New S9_Ambiente.Ambiente.Fiscal.Geral
        Try
            Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
                Sub()
                    Dim Controlador As New Classe_Fiscal_Parametros_Fiscal
                    If Not Controlador.Acha1(S9_Ambiente.Ambiente.Fiscal.Geral.Instancia.Ordem_Parametros_Fiscal) Then Controlador.Nova_Linha()
                    Controlador.Linha.Caixa_ECF = 7
                    Controlador.Gravar_Linha()
                End Sub)
            Assert.Equal(3, Servidor.Inserida("Parametros_Fiscal")("Ordem_Filial"))
            Assert.Equal(Servidor.Inserida("Parametros_Fiscal")("Ordem"), S9_Ambiente.Ambiente.Fiscal.Geral.Instancia.Ordem_Parametros_Fiscal)
        Finally
            S9_Ambiente.Ambiente.Fiscal.Geral.Instancia = Geral
        End Try
    End Sub

End Class
