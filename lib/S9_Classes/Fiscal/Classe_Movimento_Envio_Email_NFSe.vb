Imports System.Collections.ObjectModel
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The e-mail of an authorised NFS-e (the note selected in Controlador_NFSe) to its customer: the e-mail server
''' settings and layout chosen (the first settings and the default NFS-e layout when none is), the customer's contacts
''' and the contacts the e-mail goes to.
''' </summary>
Public Class Classe_Movimento_Envio_Email_NFSe
    Inherits Classe_Envio_Email_Escolhas

    Protected Overrides ReadOnly Property Tipo_Layout_Email As Enumerador.Tipo_Tela_Email
        Get
            Return Enumerador.Tipo_Tela_Email.Enviar_Email_NFSe
        End Get
    End Property

    Private ReadOnly _Controlador_NFSe As Classe_Movimento_NFSe
    Private _Lista_Contatos_Cli_For As ObservableCollection(Of Cli_For_Contatos)

    Public Sub New(Controlador_NFSe As Classe_Movimento_NFSe)
        _Controlador_NFSe = Controlador_NFSe
        If Controlador_NFSe.Item_Selecionado IsNot Nothing Then Adiciona_Itens(Lista_Contatos_Cli_For)
    End Sub

    Public ReadOnly Property Controlador_NFSe As Classe_Movimento_NFSe
        Get
            Return _Controlador_NFSe
        End Get
    End Property

    ''' <summary>Set to give up the e-mail being sent.</summary>
    Public Property Envio_Email_Abortar As Boolean

    ''' <summary>The contacts the e-mail goes to.</summary>
    Public ReadOnly Property Envio_Lista_Contatos As New ObservableCollection(Of Cli_For_Contatos)

    ''' <summary>The contacts of the note's customer (read once).</summary>
    Public ReadOnly Property Lista_Contatos_Cli_For As ObservableCollection(Of Cli_For_Contatos)
        Get
            If _Lista_Contatos_Cli_For Is Nothing Then
                Dim Nota = _Controlador_NFSe.Item_Selecionado
                _Lista_Contatos_Cli_For = Contatos_Cli_For(If(Nota Is Nothing, 0, Nota.Ordem_Cli_For))
            End If
            Return _Lista_Contatos_Cli_For
        End Get
    End Property

    ''' <summary>The server settings the e-mail goes with; Nothing when none is registered.</summary>
    Public ReadOnly Property Classe_Email_Sync As Configuracoes_Email
        Get
            Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Return Classe_Configuracoes_Email.Configuracao_Ou_Primeira(Contexto, Ordem_Configuracao_Email)
            End Using
        End Get
    End Property

    ''' <summary>An authorised note (with its verification code) and at least one contact with an e-mail to send it to.</summary>
    Public ReadOnly Property Item_Pronto_Enviar As Boolean
        Get
            Dim Nota = _Controlador_NFSe.Item_Selecionado
            Return Nota IsNot Nothing AndAlso Not String.IsNullOrEmpty(Nota.Codigo_Verificacao) AndAlso Envio_Lista_Contatos.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Sends the note's e-mail to each address through the server settings given (Classe_Email_Sync), off the screen's
    ''' thread: the layout's subject, header and footer (the default NFS-e layout when none is chosen) with the note's
    ''' number, verification code and address at the city's portal. A failure is thrown.
    ''' </summary>
    Public Function Enviar_Email(Config As Configuracoes_Email, Destinos As IEnumerable(Of String)) As Threading.Tasks.Task
        Dim Nota = _Controlador_NFSe.Item_Selecionado
        Dim Enderecos = Destinos.ToList()
        Dim Ordem_Layout = Ordem_Configuracao_Email_Layout
        Return Threading.Tasks.Task.Run(Sub()
                                            Dim Layout As Configuracoes_Email_Layout
                                            Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                                                Layout = Classe_Configuracoes_Email_Layout.Layout_Ou_Padrao(Contexto, Ordem_Layout, Tipo_Layout_Email)
                                            End Using
                                            Dim Documento As String = "NFS-e nº " & Nota.Numero_NFSe
                                            Classe_Configuracoes_Email.Enviar_Texto(Config, Enderecos, If(Layout Is Nothing OrElse String.IsNullOrEmpty(Layout.Assunto), Documento, Layout.Assunto),
                                                                                     Classe_Configuracoes_Email_Layout.Texto_Com_Layout(Layout, Documento & vbCrLf & "Código de verificação: " & Nota.Codigo_Verificacao &
                                                                                                                                        If(String.IsNullOrEmpty(Nota.Link), "", vbCrLf & Nota.Link)))
                                        End Sub)
    End Function

    ''' <summary>Adds the contacts with an e-mail (those not yet there) to the contacts the e-mail goes to.</summary>
    Public Sub Adiciona_Itens(Contatos As IEnumerable(Of Cli_For_Contatos))
        For Each Contato In Contatos
            Dim Email = If(Contato.Email, "").Trim()
            If Email <> "" AndAlso Not Envio_Lista_Contatos.Any(Function(C) String.Equals(C.Email, Email, StringComparison.OrdinalIgnoreCase)) Then Envio_Lista_Contatos.Add(Contato)
        Next
    End Sub

End Class
