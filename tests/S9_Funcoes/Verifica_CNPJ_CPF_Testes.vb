Imports S9_Funcoes
Imports Xunit

Public Class Verifica_CNPJ_CPF_Testes

    <Fact>
    Public Sub CPF_e_CNPJ_valem_so_com_os_digitos_verificadores_certos()
        Assert.True(Funcoes.Verifica_CNPJ_CPF("529.982.247-25"))
        Assert.True(Funcoes.Verifica_CNPJ_CPF("11.222.333/0001-81"))
        Assert.False(Funcoes.Verifica_CNPJ_CPF("529.982.247-24"))
        Assert.False(Funcoes.Verifica_CNPJ_CPF("11.222.333/0001-80"))
        Assert.False(Funcoes.Verifica_CNPJ_CPF("111.111.111-11"))
        Assert.False(Funcoes.Verifica_CNPJ_CPF(""))
    End Sub

End Class
