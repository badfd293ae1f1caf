Imports System.Text
Imports System.Text.RegularExpressions
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The letters and mass e-mails (table Configuracoes_Envio_Email_Mala_Direta): a letter kept under its name, its
''' RTF text with the codes [Cliente.Campo] that each addressee's customer/supplier fills (any field of the register;
''' of the mailing row when the addressee has no customer). The addressees are the mailing list the mailing selection
''' wrote (View_Mala_Direta_Manutencao), or one address typed for an e-mail. Each letter is handed to the screen to be
''' printed (Finalizar_Impressao_Cartas), or e-mailed through the e-mail server settings chosen. A demonstration
''' installation (its licence not confirmed) sends no mass e-mail.
''' </summary>
Public Class Classe_Envia_Emails_Impressao_Cartas
    Inherits S9Classe_Dados(Of Configuracoes_Envio_Email_Mala_Direta)

    ''' <summary>The addressees read (Quantidade) are ready: the screen asks to go on.</summary>
    Public Event Confirma_Envio_Emails_Impressao_Cartas(Quantidade As Long)
    ''' <summary>One letter (RTF, its codes replaced) to be printed on Impressora_Selecionada.</summary>
    Public Event Finalizar_Impressao_Cartas(Mensagem As String)
    ''' <summary>The printing or the sending has ended (Mensagem_Envio tells how it went).</summary>
    Public Event Processo_Concluido()

    ''' <summary>A code the letter's text may hold.</summary>
    Public Class Substituicao
        Public Property Codigo As String
        Public Property Descricao As String
    End Class

    Private _Destinatarios As New List(Of Mala_Direta_Detalhe)
    Private _Invalidos_Aceitos As Boolean

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    Public ReadOnly Property Controlador_Filtros_Email_Carta As New Classe_Envia_Emails_Impressao_Cartas_Filtros

    ''' <summary>The codes of the fields of the customers/suppliers register.</summary>
    Public ReadOnly Property Lista_Substituicoes As List(Of Substituicao) =
        GetType(Cli_For).GetProperties().Where(Function(P) P.PropertyType.IsValueType OrElse P.PropertyType Is GetType(String)).
            Select(Function(P) New Substituicao With {.Codigo = "[Cliente." & P.Name & "]", .Descricao = P.Name.Replace("_", " ")}).ToList()

    ''' <summary>The printers of this computer, and the one the letters go to.</summary>
    Public ReadOnly Property Impressoras As List(Of String)
        Get
            Return Classe_Configuracao_Impressoras.Impressoras_Instaladas()
        End Get
    End Property
    Public Property Impressora_Selecionada As String = ""

    ''' <summary>The e-mail server settings registered, by name.</summary>
    Public ReadOnly Property Lista_Configuracoes_Email As List(Of Configuracoes_Email)
        Get
            Return Classe_Configuracoes_Email.Configuracoes_Por_Nome(Contexto_Linha)
        End Get
    End Property

    Private _Mensagem_Envio As String = ""
    ''' <summary>How the printing or sending goes.</summary>
    Public Property Mensagem_Envio As String
        Get
            Return _Mensagem_Envio
        End Get
        Set(value As String)
            SetProperty(_Mensagem_Envio, value)
        End Set
    End Property

    ''' <summary>The letters printed / e-mails sent, and those that failed.</summary>
    Public Property Progresso_Sucesso As Integer
    Public Property Progresso_Erros As Integer

#Region "Cadastro"

    ''' <summary>Reads the letter of that Ordem.</summary>
    Public Overloads Function Acha1(Ordem As Integer, Usar_Ordem As Boolean) As Boolean
        Return Acha1(CLng(Ordem))
    End Function

    ''' <summary>The Ordem of the letter of that name (0: none).</summary>
    Public Function Verifica_Configuracao_Envio_Cadastrada(Nome As String) As Integer
        Dim Procurado = If(Nome, "").Trim()
        Return Contexto_Linha.Set(Of Configuracoes_Envio_Email_Mala_Direta)().Where(Function(C) C.Nome_Configuracao = Procurado).Select(Function(C) C.Ordem).FirstOrDefault()
    End Function

    ''' <summary>The letter needs its name, not another letter's, and its text.</summary>
    Public Overrides Sub Gravar_Linha()
        If String.IsNullOrWhiteSpace(Linha.Nome_Configuracao) Then Throw New Campo_Obrigatorio_Branco("Nome", "Informe o nome da configuração.")
        Dim Ordem = Verifica_Configuracao_Envio_Cadastrada(Linha.Nome_Configuracao)
        If Ordem <> 0 AndAlso Ordem <> Linha.Ordem Then Throw New Campo_Obrigatorio_Branco("Nome", "Já existe uma configuração com este nome.")
        If String.IsNullOrWhiteSpace(Texto_Simples(Linha.Texto)) Then Throw New Campo_Obrigatorio_Branco("Texto", "Escreva o texto da carta.")
        Linha.Nome_Configuracao = Linha.Nome_Configuracao.Trim()
        MyBase.Gravar_Linha()
    End Sub

#End Region

#Region "Destinatários"

    ''' <summary>The addressees: the one address typed (e-mail only), or the mailing list with their customers/suppliers.</summary>
    Private Function Ler_Destinatarios(Somente_Endereco As Boolean) As List(Of Mala_Direta_Detalhe)
        If Somente_Endereco Then
            Dim Endereco = If(Controlador_Filtros_Email_Carta.Endereco, "").Trim()
            Return New List(Of Mala_Direta_Detalhe) From {New Mala_Direta_Detalhe With {.Mala_Direta = New View_Mala_Direta_Manutencao With {.Nome = Endereco, .Email = Endereco}}}
        End If
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID, False)
            Dim Linhas = Contexto.Set(Of View_Mala_Direta_Manutencao)().AsNoTracking().OrderBy(Function(M) M.Nome).ThenBy(Function(M) M.Ordem).ToList()
            Dim Ordens = Linhas.Select(Function(M) M.Ordem_Cli_For).Where(Function(O) O <> 0).Distinct().ToList()
            Dim Clientes = Contexto.Set(Of Cli_For)().AsNoTracking().Where(Function(C) Ordens.Contains(C.Ordem)).ToDictionary(Function(C) C.Ordem)
            Return Linhas.Select(Function(M) New Mala_Direta_Detalhe With {.Mala_Direta = M, .Cliente = If(Clientes.ContainsKey(M.Ordem_Cli_For), Clientes(M.Ordem_Cli_For), Nothing)}).ToList()
        End Using
    End Function

    ''' <summary>Reads the letters' addressees (the mailing list) and asks to print them (Confirma_Envio_Emails_Impressao_Cartas).</summary>
    Public Async Function Retorna_Lista_Mala_Direta_Detalhe() As Task(Of List(Of Mala_Direta_Detalhe))
        _Destinatarios = Await Task.Run(Function() Ler_Destinatarios(False))
        RaiseEvent Confirma_Envio_Emails_Impressao_Cartas(_Destinatarios.Count)
        Return _Destinatarios
    End Function

    ''' <summary>Reads the e-mails' addressees; how many of them have an e-mail.</summary>
    Public Async Function Verificar_Cabecalho_Envio_Emails() As Task(Of Integer)
        Dim Somente_Endereco = Controlador_Filtros_Email_Carta.Enviar_Endereco
        _Destinatarios = Await Task.Run(Function() Ler_Destinatarios(Somente_Endereco))
        _Invalidos_Aceitos = False
        Return _Destinatarios.Where(Function(D) D.Email <> "").Count()
    End Function

    ''' <summary>
    ''' Checks the addressees' e-mails. Aceitar_Invalidos: the invalid ones are left out of the sending from now on (and
    ''' listed). Else: Nothing when the sending may go on (then asked, Confirma_Envio_Emails_Impressao_Cartas, with
    ''' the valid e-mails), an empty list when no e-mail is valid, or the addressees whose e-mail is invalid
    ''' (Sem_Email_Invalido: those with none too).
    ''' </summary>
    Public Function Valida_Emails_Envio(Aceitar_Invalidos As Boolean, Optional Sem_Email_Invalido As Boolean = True) As Task(Of List(Of Mala_Direta_Detalhe))
        Dim Invalidos = _Destinatarios.Where(Function(D) If(D.Email = "", Sem_Email_Invalido, Not Classe_Configuracoes_Email.Email_Valido(D.Email))).ToList()
        Dim Validos = Emails_Validos().Count
        If Aceitar_Invalidos Then
            _Invalidos_Aceitos = True
            Return Task.FromResult(Invalidos)
        End If
        If Validos = 0 Then Return Task.FromResult(New List(Of Mala_Direta_Detalhe))
        If Invalidos.Count > 0 AndAlso Not _Invalidos_Aceitos Then Return Task.FromResult(Invalidos)
        RaiseEvent Confirma_Envio_Emails_Impressao_Cartas(Validos)
        Return Task.FromResult(Of List(Of Mala_Direta_Detalhe))(Nothing)
    End Function

    Private Function Emails_Validos() As List(Of Mala_Direta_Detalhe)
        Return _Destinatarios.Where(Function(D) D.Email <> "" AndAlso Classe_Configuracoes_Email.Email_Valido(D.Email)).ToList()
    End Function

    Public Sub Copiar_Emails_Incorretos_Area_Transferencia(Lista As IEnumerable(Of Mala_Direta_Detalhe))
        Windows.Clipboard.SetText(String.Join("; ", Lista.Select(Function(D) D.Mala_Direta.Nome & " <" & D.Email & ">")))
    End Sub

#End Region

#Region "Cartas e e-mails"

    ''' <summary>
    ''' The text with each code [Cliente.Campo] replaced by that field of the addressee's customer/supplier, or of the
    ''' mailing row (a field neither has is left empty); in an RTF text (Rtf) the values are written in RTF.
    ''' </summary>
    Public Shared Function Substituir(Texto As String, Destinatario As Mala_Direta_Detalhe, Rtf As Boolean) As String
        Return Regex.Replace(If(Texto, ""), "\[Cliente\.(\w+)\]",
                             Function(Codigo)
                                 Dim Valor = Modulo_Relatorios.Valor_Campo({Destinatario.Cliente, Destinatario.Mala_Direta}, Codigo.Groups(1).Value)
                                 Return If(Rtf, Texto_Rtf(Valor), Valor)
                             End Function)
    End Function

    ''' <summary>A text as RTF writes it (its control characters escaped, the others by their code).</summary>
    Private Shared Function Texto_Rtf(Valor As String) As String
        Dim Escrito As New StringBuilder
        For Each Caractere In Valor
            Dim Codigo = AscW(Caractere)
            If Caractere = "\"c OrElse Caractere = "{"c OrElse Caractere = "}"c Then
                Escrito.Append("\"c).Append(Caractere)
            ElseIf Codigo > 127 Then
                Escrito.Append("\u").Append(If(Codigo > 32767, Codigo - 65536, Codigo)).Append("?"c)
            Else
                Escrito.Append(Caractere)
            End If
        Next
        Return Escrito.ToString()
    End Function

    ''' <summary>The plain text of an RTF text.</summary>
    Private Shared Function Texto_Simples(Rtf As String) As String
        If String.IsNullOrEmpty(Rtf) Then Return ""
        Dim Documento As New Windows.Documents.FlowDocument
        Dim Faixa As New Windows.Documents.TextRange(Documento.ContentStart, Documento.ContentEnd)
        Using Fluxo As New IO.MemoryStream(Encoding.UTF8.GetBytes(Rtf))
            Faixa.Load(Fluxo, Windows.DataFormats.Rtf)
        End Using
        Return Faixa.Text
    End Function

    ''' <summary>Hands each addressee's letter to the screen to be printed, then Processo_Concluido.</summary>
    Public Sub Impressao_Cartas_Mala_Direta()
        If String.IsNullOrWhiteSpace(Impressora_Selecionada) Then Throw New Campo_Obrigatorio_Branco("Impressora", "Selecione a impressora das cartas.")
        If String.IsNullOrWhiteSpace(Texto_Simples(Linha.Texto)) Then Throw New Campo_Obrigatorio_Branco("Texto", "Escreva o texto da carta.")
        Progresso_Sucesso = 0
        Progresso_Erros = 0
        For Each Destinatario In _Destinatarios
            Mensagem_Envio = "Imprimindo carta " & (Progresso_Sucesso + Progresso_Erros + 1) & " de " & _Destinatarios.Count & "..."
            RaiseEvent Finalizar_Impressao_Cartas(Substituir(Linha.Texto, Destinatario, True))
        Next
        Mensagem_Envio = Progresso_Sucesso & " carta(s) impressa(s)" & If(Progresso_Erros > 0, ", " & Progresso_Erros & " não impressa(s).", ".")
        RaiseEvent Processo_Concluido()
    End Sub

    ''' <summary>
    ''' A demonstration installation (its licence, Classe_Geral, not confirmed: serial number and release code) sends no
    ''' mass e-mail: its licence data grants it none.
    ''' </summary>
    Public Sub Verificar_Limite_Emails_Demonstracao()
        Dim Licenca As New Classe_Geral
        Licenca.Acha_Ordem1()
        If Licenca.Numero_Serie_Valido AndAlso Licenca.Codigo_Liberacao_Valido(Ambiente.Fiscal.Geral.Executando_Fiscal) Then Exit Sub
        Throw New Exception("Versão de demonstração: a licença do sistema não está liberada e não permite o envio de " & Emails_Validos().Count & " e-mail(s).")
    End Sub

    ''' <summary>
    ''' Sends each valid addressee the letter as plain text (subject and text with their codes replaced, the attachment
    ''' chosen) through the e-mail server settings chosen, on another thread with the pauses chosen; then
    ''' Processo_Concluido. The server settings, the subject and the text are required.
    ''' </summary>
    Public Sub Dispara_Emails_Mala_Direta()
        Dim Filtros = Controlador_Filtros_Email_Carta
        Dim Config As Configuracoes_Email = Classe_Configuracoes_Email.Configuracao_Ou_Primeira(Contexto_Linha, Filtros.Ordem_Configuracao_Email)
        If Config Is Nothing Then Throw New Campo_Obrigatorio_Branco("Configuração do E-mail", "Cadastre um servidor de e-mail para o envio.")
        If String.IsNullOrWhiteSpace(Filtros.Assunto) Then Throw New Campo_Obrigatorio_Branco("Assunto", "Informe o assunto do e-mail.")
        Dim Texto = Texto_Simples(Linha.Texto)
        If String.IsNullOrWhiteSpace(Texto) Then Throw New Campo_Obrigatorio_Branco("Texto", "Escreva o texto da carta.")
        Dim Anexo As Byte() = Nothing
        If Not String.IsNullOrWhiteSpace(Filtros.Email_Anexo) Then Anexo = IO.File.ReadAllBytes(Filtros.Email_Anexo)
        Enviar_Emails(Config, Emails_Validos(), Texto, Anexo)
    End Sub

    Private Async Sub Enviar_Emails(Config As Configuracoes_Email, Destinatarios As List(Of Mala_Direta_Detalhe), Texto As String, Anexo As Byte())
        Dim Filtros = Controlador_Filtros_Email_Carta
        Progresso_Sucesso = 0
        Progresso_Erros = 0
        Await Task.Run(Sub()
                           For Each Destinatario In Destinatarios
                               Mensagem_Envio = "Enviando e-mail " & (Progresso_Sucesso + Progresso_Erros + 1) & " de " & Destinatarios.Count & "..."
                               Try
                                   Classe_Configuracoes_Email.Enviar_Texto(Config, {Destinatario.Email}, Substituir(Filtros.Assunto, Destinatario, False),
                                                                           Substituir(Texto, Destinatario, False), Anexo, IO.Path.GetFileName(Filtros.Email_Anexo))
                                   Progresso_Sucesso += 1
                               Catch ex As Exception
                                   Progresso_Erros += 1
                               End Try
                               Threading.Thread.Sleep(Filtros.Pausa_Depois(Progresso_Sucesso + Progresso_Erros) * 1000)
                           Next
                       End Sub)
        Mensagem_Envio = Progresso_Sucesso & " e-mail(s) enviado(s)" & If(Progresso_Erros > 0, ", " & Progresso_Erros & " não enviado(s).", ".")
        RaiseEvent Processo_Concluido()
    End Sub

#End Region

End Class
