Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Sistema_Escritorio_Configuracoes_Email_Testes

    Private Shared Function Configuracao_Completa() As Configuracoes_Email
        Return New Configuracoes_Email With {.Configuracao = "Principal", .Servidor = "smtp.exemplo.com.br", .Nome = "Loja",
                                             .Email = "loja@exemplo.com.br"}
    End Function

    Private Shared Function Campo_Recusado(Config As Configuracoes_Email) As String
        Return Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Configuracoes_Email.Validar(Config)).Nome_Campo
    End Function

    <Fact>
    Public Sub Servidor_de_email_recusa_o_que_falta_com_o_campo_que_a_tela_conhece()
        Classe_Configuracoes_Email.Validar(Configuracao_Completa())

        Dim Sem_Servidor = Configuracao_Completa()
        Sem_Servidor.Servidor = " "
        Assert.Equal("Servidor para envio (SMTP)", Campo_Recusado(Sem_Servidor))

        Dim Email_Invalido = Configuracao_Completa()
        Email_Invalido.Email = "loja.exemplo.com.br"
        Assert.Equal("E-mail para Resposta", Campo_Recusado(Email_Invalido))

        Dim Login_Sem_Senha = Configuracao_Completa()
        Login_Sem_Senha.Autenticacao = True
        Login_Sem_Senha.Tipo_Autenticacao = Classe_Configuracoes_Email.Autenticacao_Usuario_Senha
        Login_Sem_Senha.Usuario = "loja"
        Assert.Equal("Senha", Campo_Recusado(Login_Sem_Senha))
        Login_Sem_Senha.Tipo_Autenticacao = Classe_Configuracoes_Email.Autenticacao_Usuario_Windows
        Classe_Configuracoes_Email.Validar(Login_Sem_Senha)

        Dim Firewall_Sem_Porta = Configuracao_Completa()
        Firewall_Sem_Porta.Firewall = True
        Firewall_Sem_Porta.Tipo_Firewall = "SOCKS5"
        Firewall_Sem_Porta.Firewall_Servidor = "proxy"
        Assert.Equal("Porta", Campo_Recusado(Firewall_Sem_Porta))
    End Sub

    <Fact>
    Public Sub Porta_de_envio_e_a_informada_ou_a_usual_conforme_o_SSL()
        Dim Config = Configuracao_Completa()
        Assert.Equal(25, Classe_Configuracoes_Email.Porta_Envio(Config))
        Config.SSL = True
        Assert.Equal(465, Classe_Configuracoes_Email.Porta_Envio(Config))
        Config.Porta = 587
        Assert.Equal(587, Classe_Configuracoes_Email.Porta_Envio(Config))
    End Sub

End Class
