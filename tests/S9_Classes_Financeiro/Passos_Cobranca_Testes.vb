Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Passos_Cobranca_Testes

    <Fact>
    Public Sub Passo_So_Se_Acrescenta_Depois_Do_Anterior_Configurado_E_Ate_O_Maximo()
        Dim Grupo As New Classe_Grupos_Passos_Cobranca With {.Tipo = "1"}
        Grupo.Detalhe_Filial.Desabilita_Buscas = True
        Grupo.Detalhe_Filial.Valor_Salvar = 1
        Grupo.Adiciona_Item_Lista()
        Grupo.Clona()
        Assert.Equal("Tipo Passo", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Grupo.Adiciona_Item_Lista()).Nome_Campo)

        Dim Primeiro = Grupo.Lista_Passos(0)
        Primeiro.Tipo_Passo = "L"
        Assert.Equal("Configuração", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Grupo.Adiciona_Item_Lista()).Nome_Campo)

        Primeiro.Dias_Atraso = 5
        Primeiro.Descricao = "Ligar"
        Grupo.Verifica_Modificado()
        Assert.True(Grupo.Modificado)
        Grupo.Adiciona_Item_Lista()
        Assert.Equal(5, Grupo.Dia_Atraso_Passo_Anterior(Grupo.Lista_Passos(1)))
        Assert.Equal(0, Grupo.Dia_Atraso_Passo_Anterior(Primeiro))

        For Indice = 2 To Classe_Grupos_Passos_Cobranca.Quantidade_Maxima_Passos - 1
            Dim Ultimo = Grupo.Lista_Passos.Last()
            Ultimo.Tipo_Passo = "V" : Ultimo.Dias_Atraso = Indice * 10 : Ultimo.Descricao = "Visita"
            Grupo.Adiciona_Item_Lista()
        Next
        Assert.Throws(Of Quantidade_Maxima_Itens_Lista)(Sub() Grupo.Adiciona_Item_Lista())
    End Sub

    <Fact>
    Public Sub Configuracao_Do_Passo_Pede_O_Que_O_Tipo_Precisa_E_Desfaz_O_Digitado()
        Dim Passo As New Grupos_Passos_Cobranca_Itens With {.Tipo_Passo = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Passos_Cobranca.EnviaProtesto)), .Descricao = "Cartório"}
        Dim Configuracao As New Classe_Configuracoes_Individuais_Cobranca("Enviar para Protesto", Passo, 2, 30)
        Assert.Equal("Protesto", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Configuracao.Valida_Dados()).Nome_Campo)

        Passo.Ordem_Protesto = 3
        Passo.Dias_Atraso = 30
        Assert.Equal("Enviar Após", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Configuracao.Valida_Dados()).Nome_Campo)
        Passo.Dias_Atraso = 45
        Configuracao.Valida_Dados()

        Configuracao.Retorna_Passo_Para_Original()
        Assert.Equal(0, Passo.Dias_Atraso)
        Assert.Equal(0, Passo.Ordem_Protesto)
        Assert.Equal("I", JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Passos_Cobranca.EnviaCartaInformal))
    End Sub

End Class
