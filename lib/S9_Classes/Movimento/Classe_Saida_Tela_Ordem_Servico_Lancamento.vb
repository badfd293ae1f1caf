Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The service order of the entry screen, opened for services or for parts (Tipo): the customer
''' is kept by key, code and name while the order is entered.
''' </summary>
Public Class Classe_Saida_Tela_Ordem_Servico_Lancamento
    Inherits Classe_Saida_Tela_Ordem_Servico

    ''' <summary>What the entry screen is opened for.</summary>
    Public Enum Enumerador_Tela_Ordem_Servico_Lancamento
        Serviços
        Produtos
    End Enum

    Public Sub New()
        Me.New(Enumerador_Tela_Ordem_Servico_Lancamento.Serviços)
    End Sub

    Public Sub New(Tipo As Enumerador_Tela_Ordem_Servico_Lancamento)
        MyBase.New()
        Me.Tipo = Tipo
    End Sub

    Public ReadOnly Property Tipo As Enumerador_Tela_Ordem_Servico_Lancamento

    ''' <summary>The settings of the screen.</summary>
    Public Shadows ReadOnly Property Controlador_Configuracao As Classe_Saida_Tela_Ordem_Servico_Configuracoes_Lancamento
        Get
            Return DirectCast(Configuracoes_Movimento, Classe_Saida_Tela_Ordem_Servico_Configuracoes_Lancamento)
        End Get
    End Property

    Protected Overrides Function Criar_Configuracoes() As Classe_Configuracoes_Tela_Saida
        Return New Classe_Saida_Tela_Ordem_Servico_Configuracoes_Lancamento
    End Function

    ''' <summary>
    ''' The service orders the movement search finds (its filters: customer, technician, period, details), as the order
    ''' search lists them and opens the one selected (Movimento_Ordem_Servico_Detalhe), the newest first.
    ''' </summary>
    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Movimentos = DirectCast(MyBase.Monta_Query_Pro(Contexto_Pesquisa), IQueryable(Of View_Movimento_Pesquisa))
        Return From M In Movimentos Join O In Contexto_Pesquisa.Set(Of Movimento_Ordem_Servico_Detalhe)() On M.Ordem_Movimento Equals O.Ordem_Movimento
               Order By M.Data Descending, O.Ordem Descending Select O
    End Function

    Private _Lista_Produtos_Sem_Cadastro As New List(Of String)

    ''' <summary>The names of products without registration given in earlier orders, offered while one is typed.</summary>
    Public ReadOnly Property Lista_Produtos_Sem_Cadastro As List(Of String)
        Get
            Return _Lista_Produtos_Sem_Cadastro
        End Get
    End Property

    ''' <summary>
    ''' Lists (up to Quantidade, by name) the distinct names of products without registration of the earlier orders
    ''' that start with the name being typed (Controlador_Movimento_Ordem_Servico.Nome_Prod_Serv).
    ''' </summary>
    Public Sub Preenche_Lista_Produtos_Sem_Cadastros(Quantidade As Integer)
        Dim Inicio = If(Controlador_Movimento_Ordem_Servico.Nome_Prod_Serv, "").Trim
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            _Lista_Produtos_Sem_Cadastro = Contexto.Set(Of Movimento_Ordem_Servico)().
                Where(Function(O) Not O.Ordem_Prod_Serv.HasValue AndAlso O.Nome_Prod_Serv IsNot Nothing AndAlso O.Nome_Prod_Serv.StartsWith(Inicio)).
                Select(Function(O) O.Nome_Prod_Serv).Distinct().OrderBy(Function(N) N).Take(Quantidade).ToList()
        End Using
        Envia_Propriedade_Alterada("Lista_Produtos_Sem_Cadastro")
    End Sub

    ''' <summary>
    ''' Checks the general tab before going on to the next: the order needs its customer, not a blocked one, and
    ''' the product being serviced (registered or by name).
    ''' </summary>
    Public Sub Validar_Dados_Aba_Geral()
        If Linha Is Nothing OrElse Linha.Ordem_Cli_For = 0 Then Throw New Campo_Obrigatorio_Branco("Cliente")
        If Controlador_Cli_For.Linha IsNot Nothing AndAlso Controlador_Cli_For.Linha.Bloqueado Then
            Throw New Campo_Incorreto("Cliente", "Atenção, esse Cliente está bloqueado e não será possível gravar a Ordem de Serviço")
        End If
        Dim OS = Controlador_Movimento_Ordem_Servico
        If Not OS.Ordem_Prod_Serv.HasValue AndAlso String.IsNullOrWhiteSpace(OS.Nome_Prod_Serv) Then Throw New Campo_Obrigatorio_Branco("Produto")
    End Sub

    ''' <summary>The text of the order's appointment: its customer, the product serviced and the details filled in, each under its configured name.</summary>
    Public Function Retorna_Descricao_Agendamento() As String
        Dim Texto As New Text.StringBuilder
        Texto.AppendLine("Cliente: " & Codigo_Cli_For & " - " & Nome_Cli_For)
        Dim OS = Controlador_Movimento_Ordem_Servico.Linha
        If OS Is Nothing Then Return Texto.ToString.TrimEnd
        If Not String.IsNullOrWhiteSpace(OS.Nome_Prod_Serv) Then Texto.AppendLine("Produto: " & OS.Nome_Prod_Serv)
        For i = 1 To 8
            Dim Valor = CStr(GetType(Movimento_Ordem_Servico).GetProperty("Detalhe_" & i).GetValue(OS))
            If String.IsNullOrWhiteSpace(Valor) Then Continue For
            Dim Nome = CStr(GetType(Classe_Configuracoes_Gerais_Ordem_Servico).GetProperty("NOME_DETALHE" & i).GetValue(Controlador_Configuracao_Geral))
            Texto.AppendLine(If(String.IsNullOrWhiteSpace(Nome), "Detalhe " & i, Nome) & ": " & Valor)
        Next
        Return Texto.ToString.TrimEnd
    End Function

    ''' <summary>
    ''' Copies the order chosen into the new one: its customer, the product serviced, its kind, its details and its
    ''' products and services (the copy is not written until the order is).
    ''' </summary>
    Public Sub Copiar_OS(Entidade_Copiar As Movimento_Ordem_Servico_Detalhe)
        Dim Origem As New Classe_Saida_Tela_Ordem_Servico
        Dim Ordem_Origem = If(Entidade_Copiar.Ordem_Movimento <> 0, Entidade_Copiar.Ordem_Movimento, Entidade_Copiar.Ordem)
        If Not Origem.Acha1(CLng(Ordem_Origem)) Then Throw New Campo_Incorreto("OS", "A ordem de serviço a copiar não foi encontrada.")
        Origem.Libera_Movimento_Checkout()

        Dim OS = Origem.Controlador_Movimento_Ordem_Servico.Linha
        With Controlador_Movimento_Ordem_Servico.Linha
            .Tipo_Geral = OS.Tipo_Geral
            .Detalhe_1 = OS.Detalhe_1
            .Detalhe_2 = OS.Detalhe_2
            .Detalhe_3 = OS.Detalhe_3
            .Detalhe_4 = OS.Detalhe_4
            .Detalhe_5 = OS.Detalhe_5
            .Detalhe_6 = OS.Detalhe_6
            .Detalhe_7 = OS.Detalhe_7
            .Detalhe_8 = OS.Detalhe_8
        End With
        Controlador_Movimento_Ordem_Servico.Ordem_Prod_Serv = OS.Ordem_Prod_Serv
        Controlador_Movimento_Ordem_Servico.Nome_Prod_Serv = OS.Nome_Prod_Serv

        If Origem.Linha.Ordem_Cli_For <> 0 Then
            Inicia_Cli_For(Origem.Linha.Ordem_Cli_For)
            Ordem_Cli_For = Controlador_Cli_For.Linha.Ordem
            Codigo_Cli_For = CLng(Val(Controlador_Cli_For.Linha.Codigo))
            Nome_Cli_For = Controlador_Cli_For.Linha.Nome
        End If
        Importar_Itens(Origem.Controlador_Itens.Lista_Sem_Excluidos, Nothing)
        Movimento_Alterado = True
    End Sub

End Class
