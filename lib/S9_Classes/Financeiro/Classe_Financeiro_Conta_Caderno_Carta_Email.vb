Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados

''' <summary>
''' The letters to the tab account customers (screen Tela_Carta_Cliente_Conta_Caderno): Inicia_Selecao_Contas_Email_Carta
''' reads the entries still open of the branch and customer chosen (Filtro), bought in the period chosen, of the customers
''' whose account closes on the day chosen (when ticked), and makes a letter for each customer who owes (the letter's text,
''' Texto_Cliente, with his open entries and balance); with e-mail settings chosen, after Confirma_Envio_Emails (Cancelar
''' stops them) each letter is sent to its customer's e-mail; then it raises Processo_Selecao_Relatorio_Concluido.
''' Abrir_Relatorio prints them within the margins kept per branch (Controlador_Configuracao).
''' </summary>
Public Class Classe_Financeiro_Conta_Caderno_Carta_Email
    Inherits JaltaRio_Classe_Dados.BindableBase

    Public Class Confirma_Envio_EmailsArgs
        Inherits EventArgs

        Public Property Qtde As Integer
        Public Property Cancelar As Boolean
    End Class

    Public Event Confirma_Envio_Emails(args As Confirma_Envio_EmailsArgs)
    Public Event Processo_Selecao_Relatorio_Concluido()

    Public ReadOnly Property Filtro As New Classe_Financeiro_Conta_Caderno_Filtro_v2

    ''' <summary>The period of the purchases the letters take (an end left blank: no limit).</summary>
    Public Property Data_Compras_De As Date?
    Public Property Data_Compras_Ate As Date?

    ''' <summary>Only the customers whose account closes on Dia_Fechamento_Conta (Cli_For.Conta_Fecha_Dia).</summary>
    Public Property Somente_Dia_Fechamento As Boolean
    Public Property Dia_Fechamento_Conta As Integer

    ''' <summary>The e-mail settings the letters are sent through (0: none sent; the box lists Classe_Configuracoes_Email.Configuracoes_Para_Escolha).</summary>
    Public Property Ordem_Configuracao_Email As Integer

    Private _Texto_Cliente As String = ""
    ''' <summary>The text of the letter (RTF).</summary>
    Public Property Texto_Cliente As String
        Get
            Return _Texto_Cliente
        End Get
        Set(value As String)
            SetProperty(_Texto_Cliente, value)
        End Set
    End Property

    Private _Controlador_Configuracao As Classe_Financeiro_Conta_Caderno_Carta_Email_Configuracoes
    Public ReadOnly Property Controlador_Configuracao As Classe_Financeiro_Conta_Caderno_Carta_Email_Configuracoes
        Get
            If _Controlador_Configuracao Is Nothing Then _Controlador_Configuracao = New Classe_Financeiro_Conta_Caderno_Carta_Email_Configuracoes
            Return _Controlador_Configuracao
        End Get
    End Property

    ''' <summary>The letters made by the last selection (the text is set when printed).</summary>
    Public Property Cartas As New List(Of Carta_Cliente_Atraso)

    ''' <summary>
    ''' A letter for each customer whose open entries leave a balance to pay (Nomes and Emails by Ordem_Cli_For): the entries
    ''' one a line (date, description, what each leaves open, a return against the account) and the balance.
    ''' </summary>
    Public Shared Function Montar_Cartas(Lancamentos As IEnumerable(Of View_Financeiro_Contas_Busca_Conta_Caderno), Nomes As IDictionary(Of Integer, String),
                                         Optional Emails As IDictionary(Of Integer, String) = Nothing) As List(Of Carta_Cliente_Atraso)
        Dim Brasil As New Globalization.CultureInfo("pt-BR")
        Return (From L In Lancamentos Group L By L.Ordem_Cli_For Into Do_Cliente = Group
                Let Saldo = Classe_Financeiro_Conta_Caderno_v2.Saldo(Do_Cliente)
                Where Saldo > 0
                Select New Carta_Cliente_Atraso With {
                    .Cliente = If(Nomes.ContainsKey(Ordem_Cli_For), Nomes(Ordem_Cli_For), ""), .Total = Saldo,
                    .Email = If(Emails IsNot Nothing AndAlso Emails.ContainsKey(Ordem_Cli_For), Emails(Ordem_Cli_For), ""),
                    .Contas = String.Join(vbCrLf, Do_Cliente.Select(Function(L) If(L.Data_Emissao.HasValue, L.Data_Emissao.Value.ToString("dd/MM/yyyy"), "") & "  " & L.Descricao & "  " &
                                                                           Classe_Financeiro_Conta_Caderno_v2.Saldo({L}).ToString("N2", Brasil)))}).
                OrderBy(Function(C) C.Cliente).ToList()
    End Function

    ''' <summary>
    ''' Reads the open entries of the filters, period and closing day chosen and makes the letters (Cartas), sends them when
    ''' e-mail settings are chosen (Enviar_Cartas); Processo_Selecao_Relatorio_Concluido tells the end.
    ''' </summary>
    Public Sub Inicia_Selecao_Contas_Email_Carta()
        Dim Aberta = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Consulta = Filtro.Filtrar(Contexto.Set(Of View_Financeiro_Contas_Busca_Conta_Caderno)().AsNoTracking()).Where(Function(L) L.Situacao = Aberta)
            If Data_Compras_De.HasValue Then
                Dim De = Data_Compras_De.Value.Date
                Consulta = Consulta.Where(Function(L) L.Data_Emissao >= De)
            End If
            If Data_Compras_Ate.HasValue Then
                Dim Ate = Data_Compras_Ate.Value.Date.AddDays(1)
                Consulta = Consulta.Where(Function(L) L.Data_Emissao < Ate)
            End If
            Dim Lancamentos = Consulta.ToList()
            Dim Ordens = Lancamentos.Select(Function(L) L.Ordem_Cli_For).Distinct().ToList()
            Dim Clientes = Contexto.Set(Of Cli_For)().AsNoTracking().Where(Function(P) Ordens.Contains(P.Ordem)).ToList()
            If Somente_Dia_Fechamento Then Clientes = Clientes.Where(Function(P) P.Conta_Fecha_Dia = Dia_Fechamento_Conta).ToList()
            Dim Emails = Contexto.Set(Of Cli_For_Contatos)().AsNoTracking().Where(Function(C) Ordens.Contains(C.Ordem_Cli_For) AndAlso C.Email <> "").ToList().
                GroupBy(Function(C) C.Ordem_Cli_For).ToDictionary(Function(G) G.Key, Function(G) G.First().Email)
            Cartas = Montar_Cartas(Lancamentos.Where(Function(L) Clientes.Any(Function(P) P.Ordem = L.Ordem_Cli_For)),
                                   Clientes.ToDictionary(Function(P) P.Ordem, Function(P) P.Codigo & " - " & P.Nome), Emails)
            If Ordem_Configuracao_Email <> 0 Then Enviar_Cartas(Classe_Configuracoes_Email.Configuracao_Ou_Primeira(Contexto, Ordem_Configuracao_Email))
        End Using
        RaiseEvent Processo_Selecao_Relatorio_Concluido()
    End Sub

    ''' <summary>
    ''' Sends each letter whose customer has a valid e-mail, its text (Texto_Cliente) with its entries and balance, once
    ''' Confirma_Envio_Emails, told how many, is not cancelled.
    ''' </summary>
    Private Sub Enviar_Cartas(Config As Configuracoes_Email)
        Dim Com_Email = Cartas.Where(Function(C) Not String.IsNullOrEmpty(C.Email) AndAlso Classe_Configuracoes_Email.Email_Valido(C.Email)).ToList()
        Dim Pergunta As New Confirma_Envio_EmailsArgs With {.Qtde = Com_Email.Count}
        RaiseEvent Confirma_Envio_Emails(Pergunta)
        If Pergunta.Cancelar OrElse Com_Email.Count = 0 Then Exit Sub
        Dim Texto = Texto_Carta()
        For Each Carta In Com_Email
            Classe_Configuracoes_Email.Enviar_Texto(Config, {Carta.Email}, "Conta - " & Carta.Cliente,
                                                    Texto & vbCrLf & vbCrLf & Carta.Contas & vbCrLf & "Total: " & Carta.Total.ToString("N2", New Globalization.CultureInfo("pt-BR")))
        Next
    End Sub

    ''' <summary>The letter's text (Texto_Cliente, RTF) as plain text, read on the screens' thread (the selection runs on another).</summary>
    Private Function Texto_Carta() As String
        Dim Aplicacao = Windows.Application.Current
        If Aplicacao Is Nothing Then Return Relatorio.ConvertRtfToText(Texto_Cliente)
        Return Aplicacao.Dispatcher.Invoke(Function() Relatorio.ConvertRtfToText(Texto_Cliente))
    End Function

    ''' <summary>
    ''' Prints the letters with the text given (Texto) on the date given, within the margins given in centimetres; the
    ''' preview is named after the letter's file (Caminho_Arquivo) when there is one.
    ''' </summary>
    Public Sub Abrir_Relatorio(Caminho_Arquivo As String, Texto As String, Margem_Superior As Decimal, Margem_Esquerda As Decimal, Data As Date)
        For Each Carta In Cartas
            Carta.Carta = Texto
        Next
        Dim Layout As New Relatorio_Carta_Cliente_Conta_Caderno With {.Margens = Classe_Contas_Receber_Cliente_Atraso_Relatorio.Margens_Carta(Margem_Esquerda, Nothing, Margem_Superior, Nothing)}
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Data") With {.Text = Data.ToString("dd/MM/yyyy")})
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Cartas, Layout, Titulo_Janela:=If(String.IsNullOrEmpty(Caminho_Arquivo), "", IO.Path.GetFileNameWithoutExtension(Caminho_Arquivo)))
    End Sub

    ''' <summary>The date and time of the database server (this computer's without a database).</summary>
    Public Function MSSQL_GetDate() As Date
        Return Ambiente.Data_Servidor
    End Function

End Class
