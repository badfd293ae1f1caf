Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The e-mail of an authorised NF-e or NFC-e (the note selected in Controlador_NFe) to its customer: the e-mail server
''' settings and the layout chosen (the first settings and the default e-mail layout when none is), the customer's
''' contacts and the addresses the e-mail goes to. Controlador_NFe_Email sends it.
''' </summary>
Public Class Classe_Movimento_Envio_Email_NFe
    Inherits Classe_Envio_Email_Escolhas

    Protected Overrides ReadOnly Property Tipo_Layout_Email As Enumerador.Tipo_Tela_Email
        Get
            Return Enumerador.Tipo_Tela_Email.EMAIL
        End Get
    End Property

    Private ReadOnly _Controlador_NFe As Classe_Movimento_NFe
    Private ReadOnly _Identificacao As Enumerador.Movimento.Identificacao_Documento
    Private _Controlador_NFe_Email As Classe_Movimento_NFe_Email
    Private _Lista_Contatos_Cli_For As ObservableCollection(Of Cli_For_Contatos)

    Public Sub New(Controlador_NFe As Classe_Movimento_NFe, Identificacao As Enumerador.Movimento.Identificacao_Documento)
        _Controlador_NFe = Controlador_NFe
        _Identificacao = Identificacao
        Nova_Linha()
    End Sub

    Public ReadOnly Property Controlador_NFe As Classe_Movimento_NFe
        Get
            Return _Controlador_NFe
        End Get
    End Property

    Public ReadOnly Property Identificacao As Enumerador.Movimento.Identificacao_Documento
        Get
            Return _Identificacao
        End Get
    End Property

    Public ReadOnly Property Controlador_NFe_Email As Classe_Movimento_NFe_Email
        Get
            If _Controlador_NFe_Email Is Nothing Then _Controlador_NFe_Email = New Classe_Movimento_NFe_Email(Me)
            Return _Controlador_NFe_Email
        End Get
    End Property

    ''' <summary>The layout chosen, or the default e-mail layout; Nothing when there is none.</summary>
    Public ReadOnly Property Configuracao_Email_Layout As Configuracoes_Email_Layout
        Get
            Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Return Classe_Configuracoes_Email_Layout.Layout_Ou_Padrao(Contexto, Ordem_Configuracao_Email_Layout, Enumerador.Tipo_Tela_Email.EMAIL)
            End Using
        End Get
    End Property

    ''' <summary>The contacts of the note's customer (read once).</summary>
    Public ReadOnly Property Lista_Contatos_Cli_For As ObservableCollection(Of Cli_For_Contatos)
        Get
            If _Lista_Contatos_Cli_For Is Nothing Then
                Dim Nota = _Controlador_NFe.Item_Selecionado
                _Lista_Contatos_Cli_For = Contatos_Cli_For(If(Nota Is Nothing, 0, Nota.Ordem_Cli_For))
            End If
            Return _Lista_Contatos_Cli_For
        End Get
    End Property

    ''' <summary>The addresses the e-mail goes to.</summary>
    Public ReadOnly Property Lista_Emails As New ObservableCollection(Of String)

    ''' <summary>The addresses as the screen shows and the user types them, one a line (";" and "," also part them).</summary>
    Public Property Emails As String
        Get
            Return String.Join(vbCrLf, Lista_Emails)
        End Get
        Set(value As String)
            Lista_Emails.Clear()
            For Each Email In Classe_Movimento_Envio_Email.Separar_Emails(value)
                Lista_Emails.Add(Email)
            Next
            Envia_Propriedade_Alterada("Emails")
        End Set
    End Property

    ''' <summary>Adds the contacts' e-mails (those not yet there) to the addresses of the e-mail.</summary>
    Public Sub Adiciona_Itens(Contatos As IEnumerable(Of Cli_For_Contatos))
        For Each Contato In Contatos
            Dim Email = If(Contato.Email, "").Trim()
            If Email <> "" AndAlso Not Lista_Emails.Contains(Email, StringComparer.OrdinalIgnoreCase) Then Lista_Emails.Add(Email)
        Next
        Envia_Propriedade_Alterada("Emails")
    End Sub

    ''' <summary>Starts the e-mail again: the default settings and layout, and the customer's contacts' e-mails as its addresses.</summary>
    Public Sub Nova_Linha()
        Ordem_Configuracao_Email = 0
        Ordem_Configuracao_Email_Layout = 0
        _Lista_Contatos_Cli_For = Nothing
        Lista_Emails.Clear()
        If _Controlador_NFe.Item_Selecionado IsNot Nothing Then Adiciona_Itens(Lista_Contatos_Cli_For)
        Envia_Propriedade_Alterada("Emails")
    End Sub

End Class
