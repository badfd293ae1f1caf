Imports System.Collections.ObjectModel
Imports System.Net.Mail
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The e-mail step of the collection: the customer's addresses (Email_Cliente, ";" between them), the server
''' settings and the layout the e-mail is written with; Enviar_Email sends the customer the accounts chosen and
''' takes the step.
''' </summary>
Public Class Classe_Cobranca_Manutencao_Passo_Email
    Inherits Classe_Cobranca_Manutencao_Passo_Basico

    Private _Email_Cliente As String = ""
    Private _Ordem_Layout_Email As Integer
    Private _Ordem_Configuracao_Email As Integer
    Private _Confimou_Sem_Enviar As Boolean
    Private _Lista_Contatos_Cli_For As New ObservableCollection(Of Cli_For_Contatos)

    Public Sub New(Controlador As Classe_Cobranca_Manutencao)
        MyBase.New(Controlador)
    End Sub

    Public Property Email_Cliente As String
        Get
            Return _Email_Cliente
        End Get
        Set(value As String)
            SetProperty(_Email_Cliente, value)
        End Set
    End Property

    Public Property Ordem_Layout_Email As Integer
        Get
            Return _Ordem_Layout_Email
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Layout_Email, value)
        End Set
    End Property

    Public Property Ordem_Configuracao_Email As Integer
        Get
            Return _Ordem_Configuracao_Email
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Configuracao_Email, value)
        End Set
    End Property

    ''' <summary>The user chose to take the step without sending the e-mail.</summary>
    Public Property Confimou_Sem_Enviar As Boolean
        Get
            Return _Confimou_Sem_Enviar
        End Get
        Set(value As Boolean)
            SetProperty(_Confimou_Sem_Enviar, value)
        End Set
    End Property

    ''' <summary>The contacts of the customer read by Carregar_Contatos_Cli_For.</summary>
    Public Property Lista_Contatos_Cli_For As ObservableCollection(Of Cli_For_Contatos)
        Get
            Return _Lista_Contatos_Cli_For
        End Get
        Set(value As ObservableCollection(Of Cli_For_Contatos))
            SetProperty(_Lista_Contatos_Cli_For, value)
        End Set
    End Property

    ''' <summary>The e-mail layouts of the collection and the server settings to choose from (read by Limpar_Dados).</summary>
    Public Property Lista_Layouts As New List(Of Configuracoes_Email_Layout)
    Public Property Lista_Configuracoes As New List(Of Configuracoes_Email)

    ''' <summary>Back to an empty step, with the layouts and server settings read again (the first server chosen when none is).</summary>
    Public Overrides Sub Limpar_Dados()
        MyBase.Limpar_Dados()
        Email_Cliente = ""
        Confimou_Sem_Enviar = False
        Lista_Contatos_Cli_For = New ObservableCollection(Of Cli_For_Contatos)
        Using Contexto = Classe_Cobranca_Manutencao.Conectar()
            Lista_Layouts = Layouts_Cobranca(Contexto)
            Lista_Configuracoes = Contexto.Set(Of Configuracoes_Email)().AsNoTracking().OrderBy(Function(C) C.Ordem).ToList()
        End Using
        Envia_Propriedade_Alterada("Lista_Layouts")
        Envia_Propriedade_Alterada("Lista_Configuracoes")
        If Ordem_Configuracao_Email = 0 AndAlso Lista_Configuracoes.Count > 0 Then Ordem_Configuracao_Email = Lista_Configuracoes(0).Ordem
    End Sub

    ''' <summary>
    ''' The e-mail layouts of the collection, by name: those of the collection's e-mails and those made while its steps
    ''' are configured.
    ''' </summary>
    Public Shared Function Layouts_Cobranca(Contexto As S9DbContext) As List(Of Configuracoes_Email_Layout)
        Return Classe_Configuracoes_Email_Layout.Layouts_Do_Tipo(Contexto, Enumerador.Tipo_Tela_Email.Envio_Cobranca, Enumerador.Tipo_Tela_Email.Cobranca)
    End Function

    ''' <summary>The customer's e-mail (the first of his contacts that has one).</summary>
    Public Sub Carregar_Email_Cli_For(Ordem_Cli_For As Integer)
        Using Contexto = Classe_Cobranca_Manutencao.Conectar()
            Email_Cliente = If(Contexto.Set(Of Cli_For_Contatos)().AsNoTracking().Where(Function(C) C.Ordem_Cli_For = Ordem_Cli_For AndAlso C.Email <> "").
                               Select(Function(C) C.Email).FirstOrDefault(), "")
        End Using
    End Sub

    ''' <summary>Reads the contacts of the customer that have an e-mail into Lista_Contatos_Cli_For.</summary>
    Public Sub Carregar_Contatos_Cli_For(Ordem_Cli_For As Integer)
        Using Contexto = Classe_Cobranca_Manutencao.Conectar()
            Lista_Contatos_Cli_For = New ObservableCollection(Of Cli_For_Contatos)(
                Contexto.Set(Of Cli_For_Contatos)().AsNoTracking().Where(Function(C) C.Ordem_Cli_For = Ordem_Cli_For AndAlso C.Email <> "").ToList())
        End Using
    End Sub

    ''' <summary>To send, the e-mail, its layout and its server are required.</summary>
    Public Sub Validar_Dados()
        If Confimou_Sem_Enviar Then Exit Sub
        If String.IsNullOrWhiteSpace(Email_Cliente) Then Throw New Campo_Obrigatorio_Branco("E-mail", "O campo 'E-mail' deve ser preenchido.")
        If Ordem_Layout_Email = 0 Then Throw New Campo_Obrigatorio_Branco("Layout de E-mail", "O campo 'Layout de E-mail' deve ser preenchido.")
        If Ordem_Configuracao_Email = 0 Then Throw New Campo_Obrigatorio_Branco("Servidor", "O campo 'Servidor' deve ser preenchido.")
    End Sub

    ''' <summary>Records the step on the accounts chosen (with the history typed) without sending anything.</summary>
    Public Function Carregar_Dados_Conta() As Task
        Return Concluir("Passo de e-mail confirmado sem envio.")
    End Function

    ''' <summary>The text of the e-mail: the accounts chosen (description, due date, value) within the layout.</summary>
    Private Shared Function Texto(Layout As Configuracoes_Email_Layout, Contas As List(Of View_Financeiro_Cobranca_Passos)) As String
        Dim Linhas = Contas.Select(Function(C) C.Descricao & " - vencimento " & If(C.Data_Vencimento.HasValue, C.Data_Vencimento.Value.ToString("dd/MM/yyyy"), "") &
                                               " - valor " & C.Valor_Base.ToString("N2"))
        Return Classe_Configuracoes_Email_Layout.Texto_Com_Layout(Layout, String.Join(vbCrLf, Linhas))
    End Function

    ''' <summary>Sends the customer the accounts chosen, with the layout and server chosen, and takes the step.</summary>
    Public Async Function Enviar_Email() As Task
        Validar_Dados()
        Dim Contas = Controlador.Contas_Selecionadas.ToList()
        If Contas.Count = 0 Then Throw New Campo_Obrigatorio_Branco("Contas", "Selecione ao menos uma conta.")
        Dim Destinos = Email_Cliente.Split({";"c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(E) E.Trim()).Where(Function(E) E <> "").ToList()
        Dim Ordem_Config = Ordem_Configuracao_Email, Ordem_Layout = Ordem_Layout_Email
        Await Task.Run(Sub()
                           Dim Config As Configuracoes_Email, Layout As Configuracoes_Email_Layout
                           Using Contexto = Classe_Cobranca_Manutencao.Conectar()
                               Config = Classe_Configuracoes_Email.Configuracao_Ou_Primeira(Contexto, Ordem_Config)
                               Layout = Classe_Configuracoes_Email_Layout.Layout_Ou_Padrao(Contexto, Ordem_Layout, Enumerador.Tipo_Tela_Email.Envio_Cobranca)
                           End Using
                           If Config Is Nothing Then Throw New Campo_Obrigatorio_Branco("Servidor", "Nenhuma configuração de e-mail foi encontrada.")
                           Dim Assunto = If(Layout Is Nothing OrElse String.IsNullOrEmpty(Layout.Nome_Configuracao), "Cobrança", Layout.Nome_Configuracao)
                           Dim Corpo = Texto(Layout, Contas)
                           For Each Destino In Destinos
                               Using Cliente = Classe_Configuracoes_Email.Cliente_Smtp(Config), Mensagem = Classe_Configuracoes_Email.Nova_Mensagem(Config, Destino, Assunto, Corpo)
                                   Classe_Configuracoes_Email.Enviar(Config, Cliente, Mensagem)
                               End Using
                           Next
                       End Sub)
        Await Concluir("E-mail de cobrança enviado para " & String.Join("; ", Destinos) & ".")
    End Function

End Class
