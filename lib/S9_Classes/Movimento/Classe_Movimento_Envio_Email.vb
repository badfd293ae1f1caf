Imports System.Collections.ObjectModel
Imports System.Net.Mail
Imports System.Threading.Tasks
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The e-mail of a movement (a sale or a purchase, as it is stored) to several addresses, or of its ticket as a PDF
''' (Imprimindo_Pdf): the e-mail server settings and the layout chosen (the first settings and the kind's default
''' layout when none is), the ticket's print layout, the contacts of the movement's customer or supplier and the
''' addresses typed (Emails, one a line). Validar checks it can go; Enviar_Email sends the movement's summary,
''' Enviar_Email_Ticket the ticket in the print layout chosen as a PDF.
''' </summary>
Public Class Classe_Movimento_Envio_Email
    Inherits Classe_Envio_Email_Escolhas

    Private ReadOnly _Controlador_Movimento As Classe_Movimento
    Private ReadOnly _Imprimindo_Pdf As Boolean
    Private _Controlador_Layout_Configuravel As Classe_Layout_Impressao
    Private _Lista_Contatos_Cli_For As ObservableCollection(Of Cli_For_Contatos)
    Private _Ordem_Layout_Ticket As Integer
    Private _Emails As String = ""

    Public Sub New(Controlador_Movimento As Classe_Movimento, Imprimindo_Pdf As Boolean)
        _Controlador_Movimento = Controlador_Movimento
        _Imprimindo_Pdf = Imprimindo_Pdf
        If Controlador_Movimento IsNot Nothing AndAlso Controlador_Movimento.Linha IsNot Nothing Then
            Emails = Controlador_Movimento.Controlador_Cli_For.Retorna_Um_Email()
        End If
    End Sub

    Public ReadOnly Property Controlador_Movimento As Classe_Movimento
        Get
            Return _Controlador_Movimento
        End Get
    End Property

    ''' <summary>Whether the ticket goes as a PDF (otherwise the movement's summary goes in the text).</summary>
    Public ReadOnly Property Imprimindo_Pdf As Boolean
        Get
            Return _Imprimindo_Pdf
        End Get
    End Property

    ''' <summary>The kind of e-mail whose layouts are offered: the sales' or the entries' (purchases').</summary>
    Public ReadOnly Property Tipo As Enumerador.Tipo_Tela_Email
        Get
            If _Controlador_Movimento IsNot Nothing AndAlso _Controlador_Movimento.Entrada_Saida_Enum = Enumerador.Tipos_Operacao.Entrada Then Return Enumerador.Tipo_Tela_Email.Entradas
            Return Enumerador.Tipo_Tela_Email.Vendas
        End Get
    End Property

    Protected Overrides ReadOnly Property Tipo_Layout_Email As Enumerador.Tipo_Tela_Email
        Get
            Return Tipo
        End Get
    End Property

    ''' <summary>The print layouts the ticket can be made with (its list is searched by the panel).</summary>
    Public ReadOnly Property Controlador_Layout_Configuravel As Classe_Layout_Impressao
        Get
            If _Controlador_Layout_Configuravel Is Nothing Then _Controlador_Layout_Configuravel = New Classe_Layout_Impressao
            Return _Controlador_Layout_Configuravel
        End Get
    End Property

    ''' <summary>The print layout of the ticket (0: none chosen).</summary>
    Public Property Ordem_Layout_Ticket As Integer
        Get
            Return _Ordem_Layout_Ticket
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Layout_Ticket, value)
        End Set
    End Property

#Region "Servidor e layout"

    ''' <summary>The server settings chosen in the list (Nothing: none chosen).</summary>
    Public Property Configuracao_Email As Configuracoes_Email
        Get
            Return Lista_Configuracoes_Email.FirstOrDefault(Function(C) C.Ordem = _Ordem_Configuracao_Email)
        End Get
        Set(value As Configuracoes_Email)
            Ordem_Configuracao_Email = If(value Is Nothing, 0, value.Ordem)
        End Set
    End Property

    ''' <summary>The layout chosen in the list (Nothing: none chosen).</summary>
    Public Property Configuracao_Email_Layout As Configuracoes_Email_Layout
        Get
            Return Lista_Layouts_Email.FirstOrDefault(Function(L) L.Ordem = _Ordem_Configuracao_Email_Layout)
        End Get
        Set(value As Configuracoes_Email_Layout)
            Ordem_Configuracao_Email_Layout = If(value Is Nothing, 0, value.Ordem)
        End Set
    End Property

#End Region

#Region "Destinatários"

    ''' <summary>The contacts of the movement's customer or supplier (read once).</summary>
    Public ReadOnly Property Lista_Contatos_Cli_For As ObservableCollection(Of Cli_For_Contatos)
        Get
            If _Lista_Contatos_Cli_For Is Nothing Then
                _Lista_Contatos_Cli_For = Contatos_Cli_For(If(_Controlador_Movimento Is Nothing OrElse _Controlador_Movimento.Linha Is Nothing, 0, _Controlador_Movimento.Linha.Ordem_Cli_For))
            End If
            Return _Lista_Contatos_Cli_For
        End Get
    End Property

    ''' <summary>The addresses the e-mail goes to, one a line (";" and "," also part them).</summary>
    Public Property Emails As String
        Get
            Return _Emails
        End Get
        Set(value As String)
            SetProperty(_Emails, If(value, ""))
        End Set
    End Property

    ''' <summary>The addresses of Emails, each once.</summary>
    Public ReadOnly Property Lista_Emails As List(Of String)
        Get
            Return Separar_Emails(_Emails)
        End Get
    End Property

    ''' <summary>The addresses of a text, one a line or parted by ";" or ",", each once.</summary>
    Public Shared Function Separar_Emails(Texto As String) As List(Of String)
        Return If(Texto, "").Split({vbCr, vbLf, ";", ","}, StringSplitOptions.RemoveEmptyEntries).
            Select(Function(E) E.Trim()).Where(Function(E) E <> "").Distinct(StringComparer.OrdinalIgnoreCase).ToList()
    End Function

    ''' <summary>Adds the contacts' e-mails (those not yet there) to the addresses, a line each.</summary>
    Public Sub Adiciona_Itens(Contatos As IEnumerable(Of Cli_For_Contatos))
        If Contatos Is Nothing Then Exit Sub
        Dim Lista = Lista_Emails
        For Each Contato In Contatos
            Dim Email = If(Contato.Email, "").Trim()
            If Email <> "" AndAlso Not Lista.Contains(Email, StringComparer.OrdinalIgnoreCase) Then Lista.Add(Email)
        Next
        Emails = String.Join(vbCrLf, Lista)
    End Sub

#End Region

#Region "Envio"

    ''' <summary>Whether the e-mail was checked (Validar) and waits for its layout to go.</summary>
    Public ReadOnly Property Envio_Pendente As Boolean

    ''' <summary>
    ''' Checks the e-mail can go: server settings (the first when none is chosen), the ticket's print layout when it
    ''' goes as a PDF, a layout (the kind's default when none is chosen) and valid addresses. The settings and layout
    ''' found become the chosen ones. Campo_Obrigatorio_Branco names the field the panel marks.
    ''' </summary>
    Public Sub Validar()
        _Envio_Pendente = False
        Using Contexto = Conectar()
            Dim Config = Classe_Configuracoes_Email.Configuracao_Ou_Primeira(Contexto, Ordem_Configuracao_Email)
            If Config Is Nothing Then Throw New Campo_Obrigatorio_Branco("Configuração para Envio", "Informe a configuração para envio do e-mail.")
            If Ordem_Configuracao_Email <> Config.Ordem Then Ordem_Configuracao_Email = Config.Ordem
            If _Imprimindo_Pdf AndAlso Ordem_Layout_Ticket = 0 Then Throw New Campo_Obrigatorio_Branco("Layout do Ticket", "Informe o layout do ticket.")
            Dim Layout = Classe_Configuracoes_Email_Layout.Layout_Ou_Padrao(Contexto, Ordem_Configuracao_Email_Layout, Tipo)
            If Layout Is Nothing Then Throw New Campo_Obrigatorio_Branco("Layout do E-mail", "Informe o layout do e-mail.")
            If Ordem_Configuracao_Email_Layout <> Layout.Ordem Then Ordem_Configuracao_Email_Layout = Layout.Ordem
        End Using
        Dim Destinos = Lista_Emails
        If Destinos.Count = 0 Then Throw New Campo_Obrigatorio_Branco("E-mails", "Informe ao menos um e-mail.")
        For Each Email In Destinos
            If Not Email_Valido(Email) Then Throw New Campo_Obrigatorio_Branco("E-mails", "O e-mail '" & Email & "' não é válido.")
        Next
        _Envio_Pendente = True
    End Sub

    Private Shared Function Email_Valido(Email As String) As Boolean
        Try
            Return New MailAddress(Email).Address = Email
        Catch ex As FormatException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends the movement's summary (number, date, customer or supplier, items and total) in the layout given (as the
    ''' user left it; the chosen one when Nothing) to each address, off the screen's thread. Returns "" when it went,
    ''' else why it did not.
    ''' </summary>
    Public Function Enviar_Email(Layout As Configuracoes_Email_Layout) As Task(Of String)
        _Envio_Pendente = False
        Dim Destinos = Lista_Emails
        Dim Ordem_Config = Ordem_Configuracao_Email, Ordem_Layout = Ordem_Configuracao_Email_Layout
        Return Task.Run(Function()
                            Try
                                Using Contexto = Conectar()
                                    Dim Config = Classe_Configuracoes_Email.Configuracao_Ou_Primeira(Contexto, Ordem_Config)
                                    If Config Is Nothing Then Return "Não há configuração de e-mail cadastrada."
                                    Dim Usado = If(Layout, Classe_Configuracoes_Email_Layout.Layout_Ou_Padrao(Contexto, Ordem_Layout, Tipo))
                                    Dim Movimento = Ler_Movimento(Contexto)
                                    Dim Assunto = If(Usado Is Nothing OrElse String.IsNullOrWhiteSpace(Usado.Assunto), _Controlador_Movimento.Entrada_Saida & " " & Titulo(Movimento), Usado.Assunto)
                                    Classe_Configuracoes_Email.Enviar_Texto(Config, Destinos, Assunto, Classe_Configuracoes_Email_Layout.Texto_Com_Layout(Usado, Resumo_Movimento(Contexto, Movimento)))
                                End Using
                                Return ""
                            Catch ex As Exception
                                Return ex.Message
                            End Try
                        End Function)
    End Function

    ''' <summary>
    ''' Sends the movement's ticket, made with the print layout chosen, as a PDF attached to the e-mail's layout text,
    ''' to each address. Returns "" when it went, else why it did not.
    ''' </summary>
    Public Function Enviar_Email_Ticket() As String
        _Envio_Pendente = False
        Try
            Using Contexto = Conectar()
                Dim Config = Classe_Configuracoes_Email.Configuracao_Ou_Primeira(Contexto, Ordem_Configuracao_Email)
                If Config Is Nothing Then Return "Não há configuração de e-mail cadastrada."
                Dim Layout = Classe_Configuracoes_Email_Layout.Layout_Ou_Padrao(Contexto, Ordem_Configuracao_Email_Layout, Tipo)
                Dim Movimento = Ler_Movimento(Contexto)
                Dim Pdf = Modulo_Relatorios.Pdf_Texto(Modulo_Relatorios.Texto_Movimento(Ordem_Layout_Ticket, Movimento.Ordem))
                Dim Assunto = If(Layout Is Nothing OrElse String.IsNullOrWhiteSpace(Layout.Assunto), "Ticket da " & _Controlador_Movimento.Entrada_Saida_Minusculo & " " & Titulo(Movimento), Layout.Assunto)
                Dim Texto = Classe_Configuracoes_Email_Layout.Texto_Com_Layout(Layout, "Segue em anexo o ticket da " & _Controlador_Movimento.Entrada_Saida_Minusculo & " " & Titulo(Movimento) & ".")
                Classe_Configuracoes_Email.Enviar_Texto(Config, Lista_Emails, Assunto, Texto, Pdf, "Ticket_" & Movimento.Sequencia & ".pdf", "application/pdf")
            End Using
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>The movement as stored.</summary>
    Private Function Ler_Movimento(Contexto As S9DbContext) As Movimento
        Dim Ordem_Movimento = _Controlador_Movimento.Linha.Ordem
        Dim Movimento = Contexto.Set(Of Movimento)().AsNoTracking().FirstOrDefault(Function(M) M.Ordem = Ordem_Movimento)
        If Movimento Is Nothing Then Throw New InvalidOperationException("Encontre ou grave uma " & _Controlador_Movimento.Entrada_Saida_Minusculo & ".")
        Return Movimento
    End Function

    ''' <summary>"nº" and the movement's number, and its date.</summary>
    Private Shared Function Titulo(Movimento As Movimento) As String
        Return "nº " & Movimento.Sequencia & If(Movimento.Data.HasValue, " de " & Movimento.Data.Value.ToString("dd/MM/yyyy"), "")
    End Function

    ''' <summary>The movement in plain text: number and date, its customer or supplier, each item and the total.</summary>
    Private Function Resumo_Movimento(Contexto As S9DbContext, Movimento As Movimento) As String
        Dim Ordem_Movimento = Movimento.Ordem, Ordem_Cli_For = Movimento.Ordem_Cli_For
        Dim Nome = Contexto.Set(Of Cli_For)().Where(Function(C) C.Ordem = Ordem_Cli_For).Select(Function(C) C.Nome).FirstOrDefault()
        Dim Itens = Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking().Where(Function(I) I.Ordem_Movimento = Ordem_Movimento AndAlso Not I.Linha_Excluida).OrderBy(Function(I) I.Numero_Linha).ToList()
        Dim Texto As New Text.StringBuilder
        Texto.AppendLine(_Controlador_Movimento.Entrada_Saida & " " & Titulo(Movimento))
        If Not String.IsNullOrEmpty(Nome) Then Texto.AppendLine(_Controlador_Movimento.Titulo_Cli_For & ": " & Nome)
        Texto.AppendLine()
        For Each Item In Itens
            Texto.AppendLine(Item.Quantidade.ToString("0.###") & " x " & Item.Codigo & " " & Item.Nome & " - " & Item.Preco_Unitario.ToString("N2") & " = " & Item.Preco_Total_Com_Desconto.ToString("N2"))
        Next
        Texto.AppendLine()
        Texto.Append("Total: " & Movimento.Preco_Final_Somado.ToString("N2"))
        Return Texto.ToString()
    End Function

    Private Shared Function Conectar() As S9DbContext
        Return S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Function

#End Region

End Class
