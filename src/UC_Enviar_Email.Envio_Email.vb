''' <summary>
''' E-mail panel over a controller that implements both IEnvio_Email and BindableBase. The chosen
''' layout and server settings are tracked as Ordem numbers on the controller.
''' Prosseguir_Enviar_Email builds the message body from the layout and opens a preview.
''' Enviar_Email later reads the settings row, builds the message with the layout's subject and the
''' previewed HTML, and sends it. The layout and settings handlers keep the controller's numbers in
''' step with what the user creates or edits, and the contacts window feeds addresses back into
''' Text_Emails.
''' </summary>
Public Class UC_Enviar_Email(Of Tipo_Controlador As {S9_Classes.IEnvio_Email, JaltaRio_Classe_Dados.BindableBase})
    Inherits UC_Enviar_Email

    ''' <summary>
    ''' Set by Prosseguir_Enviar_Email; when this is still Nothing, Enviar_Email sends with an empty
    ''' subject.
    ''' </summary>
    Private _Layout_Escolhido As S9_Classe_Dados.Configuracoes_Email_Layout
    ''' <summary>
    ''' Its Mensagem_HTML becomes the body; when it is Nothing, the body is empty.
    ''' </summary>
    Private _Email_Criado As S9_Classes.Classe_Email_Envio_Detalhado
    ''' <summary>
    ''' WithEvents rewires the Adicionou handler to each new instance assigned in
    ''' Carregar_Tela_Abre_Contatos.
    ''' </summary>
    Private WithEvents _Tela_Contatos As UC_Movimento_Enviar_Email_Varios_Contatos_Adicionar_Contato

    ''' <summary>The layout reviewed becomes the e-mail's; the e-mail is built with it and shown for a last look before it goes.</summary>
    Private Sub Prosseguir_Enviar_Email(Layout As S9_Classe_Dados.Configuracoes_Email_Layout)
        _Layout_Escolhido = Layout
        Controlador.Ordem_Configuracao_Email_Layout = Layout.Ordem
        _Email_Criado = New S9_Classes.Classe_Email_Envio_Detalhado With {.Ordem_Configuracao_Email = Controlador.Ordem_Configuracao_Email}
        ' Blank parts are dropped before joining. For example, header "Olá", a blank second header
        ' and footer "Obrigado" give "Olá<br/>Obrigado".
        _Email_Criado.Carrega_Mensagem_Email_Com_Imagem(String.Join("<br/>", {Layout.Texto_cabecalho, Layout.Texto_cabecalho2, Layout.Texto_rodape}.Where(Function(T) Not String.IsNullOrWhiteSpace(T))))
        _Tela_Verifica_Email = New UC_Movimento_Visualiza_Email_Criado(_Email_Criado, Texto_Cabecalho.Text, Layout.Nome_Configuracao, _Estilo_Borda_Fundo)
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_Tela_Verifica_Email, _Container_Raiz, Tela_Em_Si)
    End Sub

    ''' <summary>Sends the e-mail looked at, with the layout's subject, to the addresses typed, through the e-mail settings chosen.</summary>
    Private Sub Enviar_Email()
        Try
            ' The settings are looked up by the controller's current number, not by the one copied
            ' into _Email_Criado, so a change made after the preview still applies.
            Dim Ordem = Controlador.Ordem_Configuracao_Email
            Dim Config As S9_Classe_Dados.Configuracoes_Email
            Using Contexto = S9_Classe_Dados.S9DbContext.Conectar(S9_Ambiente.Ambiente.Banco_Dados.Conexao_Shop9, S9_Ambiente.Ambiente.Banco_Dados.Caminho_ArqID)
                Config = Contexto.Set(Of S9_Classe_Dados.Configuracoes_Email)().AsNoTracking().FirstOrDefault(Function(C) C.Ordem = Ordem)
            End Using
            ' Both checks throw into the catch, which shows the message with B_Enviar instead of
            ' the success dialog.
            If Config Is Nothing Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Configuração para Envio")
            If String.IsNullOrWhiteSpace(Text_Emails.Text) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("E-mails")
            ' Semicolons become commas, so "a@x; b@y" is passed as "a@x, b@y".
            Using Mensagem = S9_Classes.Classe_Configuracoes_Email.Nova_Mensagem(Config, Text_Emails.Text.Replace(";"c, ","c), If(_Layout_Escolhido?.Assunto, ""), If(_Email_Criado?.Mensagem_HTML, "")),
                  Cliente = S9_Classes.Classe_Configuracoes_Email.Cliente_Smtp(Config)
                ' A service order's e-mail takes the order's extract with it.
                Dim Ordem_Servico = TryCast(CObj(Controlador), S9_Classes.Classe_Envio_Email_Ordens_Servico)
                ' Only a Classe_Envio_Email_Ordens_Servico controller adds the PDF. Disposing the
                ' MailMessage in the Using also disposes the attachment and its stream.
                If Ordem_Servico IsNot Nothing Then Mensagem.Attachments.Add(New Net.Mail.Attachment(New IO.MemoryStream(Ordem_Servico.Extrato_Pdf()), "Extrato_OS.pdf", "application/pdf"))
                S9_Classes.Classe_Configuracoes_Email.Enviar(Config, Cliente, Mensagem)
            End Using
            S9_Funcoes.Dialogo.Exibir(_Container_Raiz, Tela_Em_Si, "Atenção", "E-mail enviado.", Nothing, Nothing, False, "", 1, Nothing, B_Voltar, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(_Container_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", 1, Nothing, B_Enviar, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

    ''' <summary>A layout made or changed from this screen becomes the e-mail's layout.</summary>
    Private Sub Controlador_Incluir_Layout_Email(Layout As S9_Classe_Dados.Configuracoes_Email_Layout)
        ' Only the layout number changes; _Layout_Escolhido keeps the layout passed to
        ' Prosseguir_Enviar_Email, so the subject still comes from that layout.
        Controlador.Ordem_Configuracao_Email_Layout = Layout.Ordem
    End Sub

    Private Sub Controlador_Alterar_Layout_Email(Layout As S9_Classe_Dados.Configuracoes_Email_Layout)
        Controlador.Ordem_Configuracao_Email_Layout = Layout.Ordem
    End Sub

    ''' <summary>E-mail settings made or changed from this screen become the ones the e-mail goes through.</summary>
    Private Sub Controlador_Incluir_Configuracoes_Email(Servidor As S9_Classe_Dados.Configuracoes_Email)
        ' Enviar_Email reads the settings by this number, so the change takes effect at the next
        ' send.
        Controlador.Ordem_Configuracao_Email = Servidor.Ordem
    End Sub

    Private Sub Controlador_Alterar_Configuracoes_Email(Servidor As S9_Classe_Dados.Configuracoes_Email)
        Controlador.Ordem_Configuracao_Email = Servidor.Ordem
    End Sub

    ''' <summary>Opens the contacts that have an e-mail address; those picked are added to the addresses typed.</summary>
    Private Sub Carregar_Tela_Abre_Contatos()
        Dim Contatos As ObjectModel.ObservableCollection(Of S9_Classe_Dados.Cli_For_Contatos)
        Using Contexto = S9_Classe_Dados.S9DbContext.Conectar(S9_Ambiente.Ambiente.Banco_Dados.Conexao_Shop9, S9_Ambiente.Ambiente.Banco_Dados.Caminho_ArqID)
            ' Contacts with a null or empty Email are left out; the list is sorted by Nome.
            Contatos = New ObjectModel.ObservableCollection(Of S9_Classe_Dados.Cli_For_Contatos)(
                Contexto.Set(Of S9_Classe_Dados.Cli_For_Contatos)().AsNoTracking().Where(Function(C) C.Email IsNot Nothing AndAlso C.Email <> "").OrderBy(Function(C) C.Nome).ToList())
        End Using
        _Tela_Contatos = New UC_Movimento_Enviar_Email_Varios_Contatos_Adicionar_Contato(_Container_Raiz, Tela_Em_Si, Contatos, "Contatos", _Estilo_Borda_Fundo)
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_Tela_Contatos, _Container_Raiz, Tela_Em_Si)
    End Sub

    Private Sub _Tela_Contatos_Adicionou(Contatos_Selecionados As ObjectModel.ObservableCollection(Of S9_Classe_Dados.Cli_For_Contatos)) Handles _Tela_Contatos.Adicionou
        Dim Emails = Text_Emails.Text.Split({";"c, ","c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(E) E.Trim()).ToList()
        For Each Contato In Contatos_Selecionados
            If Not Emails.Contains(Contato.Email.Trim()) Then Emails.Add(Contato.Email.Trim())
        Next
        ' Addresses are rejoined with "; ", so commas typed earlier become semicolons.
        Text_Emails.Text = String.Join("; ", Emails)
    End Sub

End Class
