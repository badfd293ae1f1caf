Imports System.Globalization
Imports JaltaRioControls
Imports Xunit

Public Class Regras_Campos_Testes

    Private ReadOnly Brasil As CultureInfo = CultureInfo.GetCultureInfo("pt-BR")

    <Fact>
    Public Sub Numero_Le_Texto_Digitado_Com_Milhar_E_Moeda()
        Assert.Equal(1234.56D, Regras_Numericas.Converter("R$ 1.234,56", Brasil))
        Assert.Equal(-10.5D, Regras_Numericas.Converter("-10,5", Brasil))
        Assert.Equal(0D, Regras_Numericas.Converter("", Brasil))
        Assert.Equal(0D, Regras_Numericas.Converter("abc", Brasil))
    End Sub

    <Fact>
    Public Sub Numero_Formata_Com_As_Casas_Decimais_Arredondando_Para_Cima_No_Meio()
        Assert.Equal("1.234,57", Regras_Numericas.Formatar(1234.565D, 2, Brasil))
        Assert.Equal("3", Regras_Numericas.Formatar(2.5D, 0, Brasil))
        Assert.Equal("1.234,5000", Regras_Numericas.Formatar(1234.5D, "N4", 2, Brasil))
    End Sub

    <Fact>
    Public Sub Numero_Recusa_Digitacao_Fora_Das_Casas_Do_Campo()
        Assert.True(Regras_Numericas.Digitacao_Valida("1.234,5", 2, False, 0, Brasil))
        Assert.False(Regras_Numericas.Digitacao_Valida("1,234", 2, False, 0, Brasil))
        Assert.False(Regras_Numericas.Digitacao_Valida("12,5", 0, False, 0, Brasil))
        Assert.False(Regras_Numericas.Digitacao_Valida("-3", 2, False, 0, Brasil))
        Assert.True(Regras_Numericas.Digitacao_Valida("-3", 2, True, 0, Brasil))
        Assert.False(Regras_Numericas.Digitacao_Valida("12345", 2, False, 4, Brasil))
    End Sub

    <Fact>
    Public Sub Mascara_Posicional_Poe_E_Tira_Os_Literais()
        Assert.Equal("123.456.789-01", Regras_Mascara.Aplicar("III.III.III-II", "12345678901"))
        Assert.Equal("12.345", Regras_Mascara.Aplicar("99.999.999/9999-99", "12a345"))
        Assert.Equal("12345678901", Regras_Mascara.Remover("III.III.III-II", "123.456.789-01"))
        Assert.True(Regras_Mascara.Completa("III.III.III-II", "12345678901"))
        Assert.False(Regras_Mascara.Completa("III.III.III-II", "1234"))
    End Sub

    <Fact>
    Public Sub Mascara_Por_Nome_Diz_O_Que_Se_Aceita()
        Assert.False(Regras_Mascara.Eh_Posicional("N2"))
        Assert.False(Regras_Mascara.Caractere_Aceito("Inteiro", "12", ","c))
        Assert.True(Regras_Mascara.Caractere_Aceito("N2", "12", ","c))
        Assert.False(Regras_Mascara.Caractere_Aceito("III-II", "123", "x"c))
        Assert.True(Regras_Mascara.Maiusculas("Caixa_Alta,Aceita_Numeros"))
        Assert.Equal("qualquer", Regras_Mascara.Aplicar("Livre", "qualquer"))
    End Sub

    <Fact>
    Public Sub Validacao_Monta_As_Mensagens_Com_O_Titulo_Do_Campo()
        Assert.Equal("O campo Filial é de preenchimento obrigatório.", Regras_Validacao.Mensagem_Campo_Obrigatorio("Filial:"))
        Assert.Equal("Preenchimento obrigatório.", Regras_Validacao.Mensagem_Campo_Obrigatorio(Nothing))
        Assert.Equal("O campo CPF deve seguir o formato III.III.III-II.", Regras_Validacao.Mensagem_Incompleto("CPF", "III.III.III-II"))
        Assert.True(Regras_Validacao.Fora_Limites(11D, Nothing, 10D))
        Assert.False(Regras_Validacao.Fora_Limites(5D, 0D, Nothing))
    End Sub

    <Fact>
    Public Sub Sim_E_Nao_Escritos_De_Varios_Jeitos_No_XAML()
        Assert.True(Regras_Validacao.Eh_Verdadeiro("Sim"))
        Assert.True(Regras_Validacao.Eh_Verdadeiro("Visible"))
        Assert.True(Regras_Validacao.Eh_Verdadeiro(True))
        Assert.False(Regras_Validacao.Eh_Verdadeiro("Nao"))
        Assert.False(Regras_Validacao.Eh_Verdadeiro(Nothing))
    End Sub

    <Fact>
    Public Sub Data_Completa_O_Que_Falta_Com_A_Referencia_E_Recusa_Data_Invalida()
        Dim Hoje As New Date(2024, 3, 15)
        Assert.Equal(New Date?(New Date(2024, 3, 5)), Regras_Data.Converter("5", Hoje, Brasil))
        Assert.Equal(New Date?(New Date(2024, 12, 25)), Regras_Data.Converter("2512", Hoje, Brasil))
        Assert.Equal(New Date?(New Date(2023, 2, 1)), Regras_Data.Converter("01/02/23", Hoje, Brasil))
        Assert.Equal(New Date?(New Date(2020, 7, 9)), Regras_Data.Converter("09072020", Hoje, Brasil))
        Assert.Null(Regras_Data.Converter("31/02/2024", Hoje, Brasil))
        Assert.Null(Regras_Data.Converter("abc", Hoje, Brasil))
        Assert.Equal("09/07/2020", Regras_Data.Formatar(New Date(2020, 7, 9), False, Brasil))
    End Sub

    <Fact>
    Public Sub Hora_Le_O_Que_Se_Digita_E_Recusa_Hora_Fora_Do_Dia()
        Assert.Equal(New TimeSpan?(New TimeSpan(8, 30, 0)), Regras_Data.Converter_Hora("0830"))
        Assert.Equal(New TimeSpan?(New TimeSpan(14, 5, 0)), Regras_Data.Converter_Hora("14:05"))
        Assert.Null(Regras_Data.Converter_Hora("25:00"))
    End Sub

End Class
