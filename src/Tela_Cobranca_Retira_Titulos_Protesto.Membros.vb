Imports System.Net.Mail
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Email

''' <summary>
''' Members of the protest withdrawal screen its code calls and no piece declares: the origin of the accounts it
''' lists, its dialogs and messages (through the project's dialog), the e-mail of the request (through the e-mail
''' server settings chosen) and the installation-log e-mail (an outside service, through its stand-in).
''' </summary>
Partial Public Class TelaAcoplavelAuxiliar

    ''' <summary>The screen the accounts listed come from (receivables).</summary>
    Public ReadOnly Property Tela_Origem As Tela_De_Origem
        Get
            Return Controlador.Controlador_Financeiro_Contas.Tela_Origem
        End Get
    End Property

    Private Sub Exibir_Dialogo(Titulo As String, Mensagem As String, Optional Retorno_Foco As Object = Nothing, Optional Erro As Boolean = False,
                               Optional Alinhamento As TextAlignment = TextAlignment.Center)
        S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, Titulo, Mensagem, Retorno_Foco:=Retorno_Foco, Alinhamento_Mensagem:=Alinhamento, Erro:=Erro)
    End Sub

    Private Sub Exibir_Mensagem(Titulo As String, Mensagem As String, Tipo As JaltaRioControls.JaltaRioMensagem.TipoMensagem, Tamanho As JaltaRioControls.JaltaRioPopup_Size)
        S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, Titulo, Mensagem, Tamanho:=S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Retorno_Foco:=B_Buscar_Titulos)
    End Sub

    Private Sub Sistema_Em_Modo_Offline(Acao As String)
        Exibir_Dialogo("Atenção!", "O sistema está em modo offline, não é possível " & Acao & "!", B_Retirar_Protesto)
    End Sub

    ''' <summary>Sends the text with the file attached to each address of Para (";" between them), under the sender's name given.</summary>
    Private Sub Enviar_Email(Para As String, Assunto As String, Config As Configuracoes_Email, Texto As String, Nome_Remetente As String, Arquivo As Anexo)
        Dim Conteudo = IO.File.ReadAllBytes(Arquivo.Caminho)
        For Each Destino In If(Para, "").Split({";"c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(E) E.Trim()).Where(Function(E) E <> "")
            Using Cliente = Classe_Configuracoes_Email.Cliente_Smtp(Config), Mensagem = Classe_Configuracoes_Email.Nova_Mensagem(Config, Destino, Assunto, Texto)
                If Not String.IsNullOrWhiteSpace(Nome_Remetente) Then Mensagem.From = New MailAddress(Mensagem.From.Address, Nome_Remetente.Trim())
                Mensagem.Attachments.Add(New Attachment(New IO.MemoryStream(Conteudo), Arquivo.Nome, "application/pdf"))
                Classe_Configuracoes_Email.Enviar(Config, Cliente, Mensagem)
            End Using
        Next
    End Sub

    Private Sub Enviar_Email_Log_Instalacao(Descricao As String, Filial As Integer)
        Classe_Log_Instalacao.Enviar_Email(Descricao, Filial)
    End Sub

End Class
