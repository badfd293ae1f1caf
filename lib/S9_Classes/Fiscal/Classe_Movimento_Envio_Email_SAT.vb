Imports System.Collections.ObjectModel
Imports System.Threading.Tasks
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The e-mail of a sale's CF-e-SAT to its customer: the e-mail server settings and layout (the first settings and the
''' default SAT layout when none is chosen), the customer's contacts, the addresses (Lista_Emails, also as typed text in
''' Link_Email) and the sending of the CF-e's XML. Enviou, Foi_Cancelado and Mensagem_Erro tell how the last sending went.
''' </summary>
Public Class Classe_Movimento_Envio_Email_SAT
    Inherits Classe_Envio_Email_Escolhas

    Protected Overrides ReadOnly Property Tipo_Layout_Email As Enumerador.Tipo_Tela_Email
        Get
            Return Enumerador.Tipo_Tela_Email.SAT
        End Get
    End Property

    Private ReadOnly _Controlador_SAT As Classe_Movimento_SAT
    Private _Lista_Contatos_Cli_For As ObservableCollection(Of Cli_For_Contatos)
    Private _Link_Email As String = ""
    Private _Pode_Modificar As Boolean = True

    Public Sub New(Controlador_SAT As Classe_Movimento_SAT)
        _Controlador_SAT = Controlador_SAT
        Nova_Linha()
    End Sub

    Public ReadOnly Property Controlador_SAT As Classe_Movimento_SAT
        Get
            Return _Controlador_SAT
        End Get
    End Property

    ''' <summary>The contacts of the sale's customer (read once).</summary>
    Public ReadOnly Property Lista_Contatos_Cli_For As ObservableCollection(Of Cli_For_Contatos)
        Get
            If _Lista_Contatos_Cli_For Is Nothing Then
                Dim Movimento = _Controlador_SAT.Controlador_Movimento
                _Lista_Contatos_Cli_For = Contatos_Cli_For(If(Movimento Is Nothing OrElse Movimento.Linha Is Nothing, 0, Movimento.Linha.Ordem_Cli_For))
            End If
            Return _Lista_Contatos_Cli_For
        End Get
    End Property

    ''' <summary>The addresses the e-mail goes to.</summary>
    Public ReadOnly Property Lista_Emails As New ObservableCollection(Of String)

    ''' <summary>The addresses as the screen shows and the user types them, separated by ";".</summary>
    Public Property Link_Email As String
        Get
            Return _Link_Email
        End Get
        Set(value As String)
            _Link_Email = If(value, "")
            Envia_Propriedade_Alterada("Link_Email")
        End Set
    End Property

    ''' <summary>Whether the user may still change the addresses and send again.</summary>
    Public Property Pode_Modificar As Boolean
        Get
            Return _Pode_Modificar
        End Get
        Set(value As Boolean)
            _Pode_Modificar = value
            Envia_Propriedade_Alterada("Pode_Modificar")
        End Set
    End Property

    Public Property Enviou As Boolean
    Public Property Foi_Cancelado As Boolean
    Public Property Mensagem_Erro As String = ""

    ''' <summary>Adds the contacts' e-mails (those not yet there) to the addresses.</summary>
    Public Sub Adiciona_Itens(Contatos As IEnumerable(Of Cli_For_Contatos))
        For Each Contato In Contatos
            Adiciona_Email(Contato.Email)
        Next
        Link_Email = String.Join("; ", Lista_Emails)
    End Sub

    Private Sub Adiciona_Email(Email As String)
        Email = If(Email, "").Trim()
        If Email <> "" AndAlso Not Lista_Emails.Contains(Email, StringComparer.OrdinalIgnoreCase) Then Lista_Emails.Add(Email)
    End Sub

    ''' <summary>Starts the e-mail again: the default settings and layout, the customer's contacts' e-mails as its addresses.</summary>
    Public Sub Nova_Linha()
        Ordem_Configuracao_Email = 0
        Ordem_Configuracao_Email_Layout = 0
        Enviou = False
        Foi_Cancelado = False
        Mensagem_Erro = ""
        _Lista_Contatos_Cli_For = Nothing
        Lista_Emails.Clear()
        If _Controlador_SAT.Controlador_Movimento IsNot Nothing AndAlso _Controlador_SAT.Controlador_Movimento.Linha IsNot Nothing Then Adiciona_Itens(Lista_Contatos_Cli_For)
    End Sub

    ''' <summary>Takes the layout chosen (Nothing: the user gave up the e-mail, Foi_Cancelado) and shows the addresses.</summary>
    Public Function Preparar_Envio_Email(Layout As Configuracoes_Email_Layout, Container_Raiz As Object, Tela_Em_Si As Object, Tela_Filha As Boolean) As Task
        Foi_Cancelado = Layout Is Nothing
        If Layout IsNot Nothing Then Ordem_Configuracao_Email_Layout = Layout.Ordem
        Link_Email = String.Join("; ", Lista_Emails)
        Return Task.CompletedTask
    End Function

    ''' <summary>
    ''' Sends the CF-e's XML, with the layout's subject, header and footer, to each address (those typed in Link_Email
    ''' included), off the screen's thread. Enviou is set when it went; otherwise Mensagem_Erro tells why.
    ''' </summary>
    Public Function Enviar_Email(Container_Raiz As Object, Tela_Em_Si As Object) As Task
        Enviou = False
        Mensagem_Erro = ""
        For Each Email In Link_Email.Split({";"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
            Adiciona_Email(Email)
        Next
        Dim Movimento = _Controlador_SAT.Controlador_Movimento
        If Lista_Emails.Count = 0 Then
            Mensagem_Erro = "Informe ao menos um e-mail."
            Return Task.CompletedTask
        End If
        If Movimento Is Nothing OrElse Movimento.Linha Is Nothing OrElse Not Movimento.Controlador_Documentos_Fiscais.Acha1("59", Movimento.Linha.Ordem) OrElse
           String.IsNullOrEmpty(Movimento.Controlador_Documentos_Fiscais.Linha.XML_Autorizacao) Then
            Mensagem_Erro = "Não é possível enviar e-mail de uma nota não autorizada."
            Return Task.CompletedTask
        End If
        Dim CFe = Movimento.Controlador_Documentos_Fiscais.Linha
        Dim Destinos = Lista_Emails.ToList()
        Dim Ordem_Config = Ordem_Configuracao_Email, Ordem_Layout = Ordem_Configuracao_Email_Layout
        Return Task.Run(Sub()
                            Try
                                Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                                    Dim Config = Classe_Configuracoes_Email.Configuracao_Ou_Primeira(Contexto, Ordem_Config)
                                    If Config Is Nothing Then Throw New InvalidOperationException("Não há configuração de e-mail cadastrada.")
                                    Dim Layout = Classe_Configuracoes_Email_Layout.Layout_Ou_Padrao(Contexto, Ordem_Layout, Enumerador.Tipo_Tela_Email.SAT)
                                    Dim Assunto As String = If(Layout Is Nothing OrElse String.IsNullOrEmpty(Layout.Assunto), "CF-e-SAT nº " & CFe.Numero, Layout.Assunto)
                                    Dim Texto As String = Classe_Configuracoes_Email_Layout.Texto_Com_Layout(Layout, "CF-e-SAT nº " & CFe.Numero & vbCrLf & "Chave de acesso: " & CFe.Chave_Acesso)
                                    Classe_Configuracoes_Email.Enviar_Com_Xml(Config, Destinos, Assunto, Texto, CFe.XML_Autorizacao, "CFe" & CFe.Chave_Acesso & ".xml")
                                End Using
                                Enviou = True
                                _Controlador_SAT.Mensagem = "E-mail enviado."
                            Catch ex As Exception
                                Mensagem_Erro = ex.Message
                            End Try
                        End Sub)
    End Function

End Class
