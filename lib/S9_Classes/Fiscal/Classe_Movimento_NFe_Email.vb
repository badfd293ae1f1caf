Imports System.Threading.Tasks
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' Sends the e-mail of an authorised note (Classe_Movimento_Envio_Email_NFe): the layout's subject, header and footer
''' with the note's data, and its XML attached, to each address, through the server settings chosen. Enviar_SyncEmail
''' tells how it went (Enum_Erro).
''' </summary>
Public Class Classe_Movimento_NFe_Email

    ''' <summary>The result of a sending: OK; REENVIAR / NOVO / EDITAR the user chose to send again, start anew or edit;
    ''' the others, why nothing was sent.</summary>
    Public Enum Enum_Erro
        OK
        REENVIAR
        NOVO
        EDITAR
        SEM_PERMISSAO
        SEM_CONFIGURACAO
        SEM_DESTINATARIO
        NOTA_NAO_AUTORIZADA
        FALHA_ENVIO
    End Enum

    Private ReadOnly _Envio As Classe_Movimento_Envio_Email_NFe

    Public Sub New(Envio As Classe_Movimento_Envio_Email_NFe)
        _Envio = Envio
    End Sub

    ''' <summary>The message of the last failure.</summary>
    Public Property Mensagem_Erro As String = ""

    ''' <summary>
    ''' Sends the e-mail off the screen's thread. With Verificar_Permissao the employee must be allowed to send e-mails
    ''' of notes, unless a master password was given (Senha). The note must be authorised, have an address and server
    ''' settings.
    ''' </summary>
    Public Function Enviar_SyncEmail(Verificar_Permissao As Boolean, Solicita_Senha As Boolean, Senha As String) As Task(Of Enum_Erro)
        Dim Nota = _Envio.Controlador_NFe.Item_Selecionado
        If Verificar_Permissao AndAlso String.IsNullOrEmpty(Senha) AndAlso Not New Classe_Movimento_NFe_Permissoes_Email(_Envio.Identificacao).PERMITE_ENVIAR_EMAIL Then
            Return Falha(Enum_Erro.SEM_PERMISSAO, "O funcionário não tem permissão para enviar e-mail.")
        End If
        If Nota Is Nothing OrElse String.IsNullOrEmpty(Nota.Protocolo_Autorizacao) Then Return Falha(Enum_Erro.NOTA_NAO_AUTORIZADA, "Não é possível enviar e-mail de uma nota não autorizada.")
        If String.IsNullOrEmpty(Nota.XML_NFe) Then Return Falha(Enum_Erro.NOTA_NAO_AUTORIZADA, "O XML da nota não foi gerado.")
        Dim Destinos = _Envio.Lista_Emails.ToList()
        If Destinos.Count = 0 Then Return Falha(Enum_Erro.SEM_DESTINATARIO, "Informe ao menos um e-mail.")
        Dim Layout = _Envio.Configuracao_Email_Layout
        Dim Ordem_Config = _Envio.Ordem_Configuracao_Email
        Return Task.Run(Function()
                            Try
                                Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                                    Dim Config = Classe_Configuracoes_Email.Configuracao_Ou_Primeira(Contexto, Ordem_Config)
                                    If Config Is Nothing Then Return Falha(Enum_Erro.SEM_CONFIGURACAO, "Não há configuração de e-mail cadastrada.").Result
                                    Dim Documento As String = If(Nota.Modelo = "65", "NFC-e", "NF-e")
                                    Dim Assunto As String = If(Layout Is Nothing OrElse String.IsNullOrEmpty(Layout.Assunto), Documento & " nº " & Nota.Numero, Layout.Assunto)
                                    Dim Texto As String = Classe_Configuracoes_Email_Layout.Texto_Com_Layout(Layout,
                                                          Documento & " nº " & Nota.Numero & " série " & Nota.Serie & vbCrLf & "Chave de acesso: " & Nota.Chave_Acesso)
                                    Classe_Configuracoes_Email.Enviar_Com_Xml(Config, Destinos, Assunto, Texto, Classe_Movimento_NFe.Montar_nfeProc(Nota), Nota.Chave_Acesso & "-procNFe.xml")
                                End Using
                                _Envio.Controlador_NFe.Mensagem = "E-mail enviado."
                                Return Enum_Erro.OK
                            Catch ex As Exception
                                Return Falha(Enum_Erro.FALHA_ENVIO, ex.Message).Result
                            End Try
                        End Function)
    End Function

    Private Function Falha(Erro As Enum_Erro, Mensagem As String) As Task(Of Enum_Erro)
        Mensagem_Erro = Mensagem
        _Envio.Controlador_NFe.Mensagem = Mensagem
        Return Task.FromResult(Erro)
    End Function

End Class
