Imports System.Net
Imports System.Net.Mail
Imports System.Text
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The e-mail servers (table Configuracoes_Email): named SMTP settings (server, port, SSL, login, an optional
''' firewall) with the sender's name, reply address, picture and sending options. The register opens in the simple
''' search or alone over a sending screen; its test sends an e-mail to the reply address with the settings.
''' </summary>
Public Class Classe_Configuracoes_Email
    Inherits S9Classe_Dados(Of Configuracoes_Email)
    Implements IClasse_Dados_Busca_Simples

    Public Const Autenticacao_Usuario_Senha As String = "Usuário e senha"
    Public Const Autenticacao_Usuario_Windows As String = "Usuário do Windows"

    ''' <summary>The kinds of login the SMTP server may ask for (Configuracoes_Email.Tipo_Autenticacao).</summary>
    Public Shared ReadOnly Property Tipos_Autenticacao As String() = {Autenticacao_Usuario_Senha, Autenticacao_Usuario_Windows}

    ''' <summary>The kinds of firewall (proxy) the e-mails may leave through (Configuracoes_Email.Tipo_Firewall).</summary>
    Public Shared ReadOnly Property Tipos_Firewall As String() = {"HTTP", "SOCKS4", "SOCKS5"}

    ''' <summary>Raised when the test e-mail has been sent (Erro Nothing) or has failed.</summary>
    Public Event Processo_Concluido_Email_Teste(Erro As Exception)

    Private _Texto As String = ""

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The name of the settings when its field took the focus, and when it left it.</summary>
    Public Property Nome_Configuracao_Antes As String = ""
    Public Property Nome_Configuracao_Depois As String = ""

    ''' <summary>The signature's editor: the codes that can be typed in it.</summary>
    Public ReadOnly Property Assinatura As New Assinatura_Email

    ''' <summary>The settings listed in the screen's side search (those of the last search).</summary>
    Public ReadOnly Property Lista_Busca_Lateral As IList
        Get
            Return Lista
        End Get
    End Property

#Region "Pesquisa"

    Public Overloads Sub Pesquisar(Texto As String) Implements IClasse_Dados_Busca_Simples.Pesquisar
        _Texto = If(Texto, "").Trim()
        Pesquisar()
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Consulta = Contexto_Pesquisa.Set(Of Configuracoes_Email)().AsQueryable()
        If _Texto <> "" Then
            Dim Texto = _Texto
            Consulta = Consulta.Where(Function(C) C.Configuracao.Contains(Texto) OrElse C.Nome.Contains(Texto) OrElse C.Email.Contains(Texto))
        End If
        Return Consulta.OrderBy(Function(C) C.Configuracao)
    End Function

    Private Sub Classe_Configuracoes_Email_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles Me.Pesquisa_Concluida
        Envia_Propriedade_Alterada("Lista_Busca_Lateral")
    End Sub

#End Region

#Region "Linha"

    ''' <summary>Reads the settings of that Ordem.</summary>
    Public Function Acha1_Ordem(Ordem As Integer) As Boolean
        Return Acha1(CLng(Ordem), Nothing, True)
    End Function

    ''' <summary>
    ''' Reads the first settings that meet the condition. When none does, the settings being edited stay (a name typed
    ''' that no settings have yet is the new name of these).
    ''' </summary>
    Public Overrides Function Acha1(Condicao As Linq.Expressions.Expression(Of Func(Of Configuracoes_Email, Boolean)), Optional Incluir As String() = Nothing, Optional Novo_Contexto As Boolean = False) As Boolean
        If Linha IsNot Nothing AndAlso Not Contexto_Lista.Set(Of Configuracoes_Email)().Any(Condicao) Then Return False
        Return MyBase.Acha1(Condicao, Incluir, Novo_Contexto)
    End Function

    ''' <summary>New settings: no SSL, login by user and password.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Tipo_Autenticacao = Autenticacao_Usuario_Senha
        Linha.Imagem_Banco = ""
        Nome_Configuracao_Antes = ""
        Nome_Configuracao_Depois = ""
    End Sub

    ''' <summary>Whether other settings already have the name.</summary>
    Public Function Busca_Nome_Repetido(Nome As String) As Boolean
        Dim Nome_Procurado = If(Nome, "").Trim()
        If Nome_Procurado = "" Then Return False
        Dim Ordem = If(Linha Is Nothing, 0, Linha.Ordem)
        Return Contexto_Lista.Set(Of Configuracoes_Email)().Any(Function(C) C.Configuracao = Nome_Procurado AndAlso C.Ordem <> Ordem)
    End Function

    ''' <summary>
    ''' The settings need their name, the SMTP server, the sender's name and a valid reply address; a login its kind,
    ''' and with user and password both; a firewall its kind, address and port, and its login both user and password.
    ''' The field names are those the screen knows.
    ''' </summary>
    Public Shared Sub Validar(Config As Configuracoes_Email)
        If String.IsNullOrWhiteSpace(Config.Configuracao) Then Throw New Campo_Obrigatorio_Branco("Nome da Configuração", "Informe o nome da configuração.")
        If String.IsNullOrWhiteSpace(Config.Servidor) Then Throw New Campo_Obrigatorio_Branco("Servidor para envio (SMTP)", "Informe o servidor para envio (SMTP).")
        If String.IsNullOrWhiteSpace(Config.Nome) Then Throw New Campo_Obrigatorio_Branco("Nome", "Informe o nome que aparecerá para quem receber o e-mail.")
        If String.IsNullOrWhiteSpace(Config.Email) Then Throw New Campo_Obrigatorio_Branco("E-mail para Resposta", "Informe o e-mail para resposta.")
        If Not Email_Valido(Config.Email) Then Throw New Campo_Obrigatorio_Branco("E-mail para Resposta", "O e-mail para resposta não é válido.")
        If Config.Autenticacao Then
            If Not Tipos_Autenticacao.Contains(Config.Tipo_Autenticacao) Then Throw New Campo_Obrigatorio_Branco("Tipo_Autenticacao", "Informe o tipo de autenticação.")
            If Config.Tipo_Autenticacao = Autenticacao_Usuario_Senha Then
                If String.IsNullOrWhiteSpace(Config.Usuario) Then Throw New Campo_Obrigatorio_Branco("Usuário", "Informe o usuário da autenticação.")
                If String.IsNullOrEmpty(Config.Senha) Then Throw New Campo_Obrigatorio_Branco("Senha", "Informe a senha da autenticação.")
            End If
        End If
        If Config.Firewall Then
            If Not Tipos_Firewall.Contains(Config.Tipo_Firewall) Then Throw New Campo_Obrigatorio_Branco("Tipo_Firewall", "Informe o tipo de firewall.")
            If String.IsNullOrWhiteSpace(Config.Firewall_Servidor) Then Throw New Campo_Obrigatorio_Branco("Servidor", "Informe o servidor do firewall.")
            If Config.Firewall_Porta <= 0 Then Throw New Campo_Obrigatorio_Branco("Porta", "Informe a porta do firewall.")
            If Config.Firewall_Autenticacao Then
                If String.IsNullOrWhiteSpace(Config.Firewall_Usuario) Then Throw New Campo_Obrigatorio_Branco("Usuário_Firewall", "Informe o usuário do firewall.")
                If String.IsNullOrEmpty(Config.Firewall_Senha) Then Throw New Campo_Obrigatorio_Branco("Senha_Firewall", "Informe a senha do firewall.")
            End If
        End If
    End Sub

    Public Shared Function Email_Valido(Email As String) As Boolean
        Try
            Return New MailAddress(Email.Trim()).Address = Email.Trim()
        Catch ex As FormatException
            Return False
        End Try
    End Function

    ''' <summary>Checks and writes the settings; the name may not be that of other settings.</summary>
    Public Overrides Sub Gravar_Linha()
        Validar(Linha)
        Linha.Configuracao = Linha.Configuracao.Trim()
        Linha.Email = Linha.Email.Trim()
        If Busca_Nome_Repetido(Linha.Configuracao) Then Throw New Campo_Incorreto("Nome da Configuração", "Já existe outra configuração com este nome.")
        MyBase.Gravar_Linha()
    End Sub

#End Region

#Region "Envio"

    ''' <summary>The SMTP port the settings use: the one given, or the usual one (465 with SSL, 25 without).</summary>
    Public Shared Function Porta_Envio(Config As Configuracoes_Email) As Integer
        If Config.Porta > 0 Then Return Config.Porta
        Return If(Config.SSL, 465, 25)
    End Function

    ''' <summary>A stored password in plain text (they are kept protected by Criptografa_Texto2).</summary>
    Private Shared Function Senha_Aberta(Senha_Protegida As String) As String
        Return JaltaRio_Funcoes.Extensoes_Criptografia_Shop8.Descriptografa_Texto2(Senha_Protegida)
    End Function

    ''' <summary>The SMTP client of the settings (server, port, SSL and login).</summary>
    Public Shared Function Cliente_Smtp(Config As Configuracoes_Email) As SmtpClient
        If Config.Firewall Then Throw New InvalidOperationException("O envio de e-mails através de firewall (proxy) não é suportado por este computador. Desmarque a opção de firewall.")
        Dim Cliente As New SmtpClient(Config.Servidor.Trim(), Porta_Envio(Config)) With {.EnableSsl = Config.SSL, .DeliveryMethod = SmtpDeliveryMethod.Network}
        If Config.Autenticacao Then
            If Config.Tipo_Autenticacao = Autenticacao_Usuario_Windows Then
                Cliente.UseDefaultCredentials = True
            Else
                Cliente.UseDefaultCredentials = False
                Cliente.Credentials = New NetworkCredential(Config.Usuario, Senha_Aberta(Config.Senha))
            End If
        End If
        Return Cliente
    End Function

    ''' <summary>An e-mail from the settings' sender (their name and reply address), with their read receipt and format.</summary>
    Public Shared Function Nova_Mensagem(Config As Configuracoes_Email, Para As String, Assunto As String, Texto As String) As MailMessage
        Dim Remetente As New MailAddress(Config.Email.Trim(), If(Config.Nome, "").Trim())
        Dim Mensagem As New MailMessage With {.From = Remetente, .Subject = Assunto, .Body = Texto, .IsBodyHtml = Config.Enviar_HTML OrElse Config.Enviar_HTML_Imagem,
                                              .BodyEncoding = Encoding.UTF8, .SubjectEncoding = Encoding.UTF8}
        Mensagem.To.Add(Para)
        Mensagem.ReplyToList.Add(Remetente)
        If Config.Confirmacao_Leitura_E_Mail Then Mensagem.Headers.Add("Disposition-Notification-To", Remetente.Address)
        Return Mensagem
    End Function

    ''' <summary>
    ''' Sends the e-mail through the settings' server and records it among the e-mails sent (View_Emails_Enviados): when,
    ''' its subject, text and addressees, the employee who sent it and the settings used.
    ''' </summary>
    Public Shared Sub Enviar(Config As Configuracoes_Email, Cliente As SmtpClient, Mensagem As MailMessage)
        Cliente.Send(Mensagem)
        Dim Usuario = TryCast(Ambiente.Usuario_Atual.Instancia, Funcionarios)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Contexto.Set(Of View_Emails_Enviados)().Add(New View_Emails_Enviados With {
                .Data = Date.Now, .Assunto = Mensagem.Subject, .Mensagem = Mensagem.Body, .Destinatarios = String.Join("; ", Mensagem.To.Select(Function(E) E.Address)),
                .Nome_Enviador = Usuario?.Apelido, .Ordem_Funcionario = If(Usuario Is Nothing, 0, Usuario.Ordem), .Ordem_Configuracao_Email = Config.Ordem})
            Contexto.SaveChanges()
        End Using
    End Sub

    ''' <summary>Every server settings registered, by name (for a sending screen's list).</summary>
    Public Shared Function Configuracoes_Por_Nome(Contexto As S9DbContext) As List(Of Configuracoes_Email)
        Return Contexto.Set(Of Configuracoes_Email)().AsNoTracking().OrderBy(Function(C) C.Configuracao).ToList()
    End Function

    ''' <summary>
    ''' Every server settings registered, by name, after a blank one (Ordem 0: none, or any), read when a box to choose them
    ''' is made (the sent e-mails' search and deletion criteria, the tab account letters).
    ''' </summary>
    Public Shared ReadOnly Property Configuracoes_Para_Escolha As List(Of Configuracoes_Email)
        Get
            Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Lista = Configuracoes_Por_Nome(Contexto)
                Lista.Insert(0, New Configuracoes_Email With {.Configuracao = ""})
                Return Lista
            End Using
        End Get
    End Property

    ''' <summary>The server settings of that key, or (0) the first ones registered; Nothing when there are none.</summary>
    Public Shared Function Configuracao_Ou_Primeira(Contexto As S9DbContext, Ordem As Integer) As Configuracoes_Email
        If Ordem <> 0 Then Return Contexto.Set(Of Configuracoes_Email)().AsNoTracking().FirstOrDefault(Function(C) C.Ordem = Ordem)
        Return Contexto.Set(Of Configuracoes_Email)().AsNoTracking().OrderBy(Function(C) C.Ordem).FirstOrDefault()
    End Function

    ''' <summary>Sends the plain text to each address, with the document (XML text) attached under its file name.</summary>
    Public Shared Sub Enviar_Com_Xml(Config As Configuracoes_Email, Destinos As IEnumerable(Of String), Assunto As String, Texto As String, Xml As String, Nome_Arquivo As String)
        Enviar_Texto(Config, Destinos, Assunto, Texto, Encoding.UTF8.GetBytes(Xml), Nome_Arquivo, "application/xml")
    End Sub

    ''' <summary>Sends the plain text to each address, with the file (when given) attached under its name and content type.</summary>
    Public Shared Sub Enviar_Texto(Config As Configuracoes_Email, Destinos As IEnumerable(Of String), Assunto As String, Texto As String,
                                   Optional Anexo As Byte() = Nothing, Optional Nome_Arquivo As String = "", Optional Tipo_Conteudo As String = "application/octet-stream")
        For Each Destino In Destinos
            Using Cliente = Cliente_Smtp(Config), Mensagem = Nova_Mensagem(Config, Destino, Assunto, Texto)
                Mensagem.IsBodyHtml = False
                If Anexo IsNot Nothing Then Mensagem.Attachments.Add(New Attachment(New IO.MemoryStream(Anexo), Nome_Arquivo, Tipo_Conteudo))
                Enviar(Config, Cliente, Mensagem)
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Sends a test e-mail with the current settings to their reply address; Processo_Concluido_Email_Teste tells
    ''' how it went.
    ''' </summary>
    Public Sub Enviar_Email_Teste(Texto As String)
        Dim Erro As Exception = Nothing
        Try
            Validar(Linha)
            Using Cliente = Cliente_Smtp(Linha), Mensagem = Nova_Mensagem(Linha, Linha.Email.Trim(), "Teste de configuração de e-mail", Texto)
                Enviar(Linha, Cliente, Mensagem)
            End Using
        Catch ex As Exception
            Erro = If(TypeOf ex Is SmtpException AndAlso ex.InnerException IsNot Nothing,
                      New Exception("Não foi possível enviar o e-mail de teste: " & ex.Message & " " & ex.InnerException.Message, ex), ex)
        End Try
        RaiseEvent Processo_Concluido_Email_Teste(Erro)
    End Sub

#End Region

    ''' <summary>The signature's editor: the codes of the sender's data that can be typed in it after "&lt;".</summary>
    Public Class Assinatura_Email
        Public ReadOnly Property Lista_Observacao_Substituicao As New List(Of Codigo_Substituicao) From {
            New Codigo_Substituicao With {.Codigo = "<NOME>"},
            New Codigo_Substituicao With {.Codigo = "<EMAIL>"},
            New Codigo_Substituicao With {.Codigo = "<DATA>"}}
    End Class

    ''' <summary>A code of the signature.</summary>
    Public Class Codigo_Substituicao
        Public Property Codigo As String
    End Class

End Class
