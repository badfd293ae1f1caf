Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the customers' credit limit: the customers with a credit limit, of the class and the customer
''' chosen (all when none), each with its limit, what it owes on receivables still open (their value less what was paid
''' of them), the accounts apart from the cheques, and what is left of the limit. The accounts counted are those issued
''' in the period of Data_Escolhida (the whole period, today, this month, or the dates typed when Personalizado).
''' Ordenacao: by name (Credito_Todos or none), the most used first, the greatest or the smallest limit first. The
''' screen's combos give the keys' texts (underscores as spaces), which are read as the keys. Pesquisar reads the
''' customers; Abrir_Relatorio prints them.
''' </summary>
Public Class Classe_Cli_For_Limite_Credito_Relatorio
    Inherits JaltaRio_Classe_Dados.BindableBase
    Implements IRelatorio_Impressao

    Public Const Credito_Mais_Usado As String = "Credito_Mais_Usado"
    Public Const Credito_Maior_Valor As String = "Credito_Maior_Valor"
    Public Const Credito_Menor_Valor As String = "Credito_Menor_Valor"
    Public Const Hoje As String = "Hoje"
    Public Const Este_Mes As String = "Este_Mes"
    Public Const Personalizado As String = "Personalizado"

    Private _Ordenacao As String
    Private _Data_Escolhida As String
    Private _Data_Inicio As Date?
    Private _Data_Fim As Date?
    Private _Pode_Imprimir As Boolean = True

    Public ReadOnly Property Detalhe_Classe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For_Classes)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>The customers read by the last search, in the order chosen.</summary>
    Public Property Linhas As New List(Of Linha_Limite_Credito)

    Public Sub New()
        AddHandler Detalhe_Classe_Cliente.PropertyChanged, Sub(s, e)
                                                               If e.PropertyName = "Valor_Chave" Then Envia_Propriedade_Alterada("Classe")
                                                               If e.PropertyName = "Valor_Detalhe" Then Envia_Propriedade_Alterada("Nome")
                                                           End Sub
        AddHandler Detalhe_Cliente.PropertyChanged, Sub(s, e)
                                                        If e.PropertyName = "Linha_Detalhe" Then Envia_Propriedade_Alterada("Cliente")
                                                    End Sub
    End Sub

    ''' <summary>The code of the customer class typed (Detalhe_Classe_Cliente).</summary>
    Public Property Classe As Object
        Get
            Return Detalhe_Classe_Cliente.Valor_Chave
        End Get
        Set(value As Object)
            Detalhe_Classe_Cliente.Valor_Chave = value
        End Set
    End Property

    ''' <summary>The name of the customer class chosen.</summary>
    Public ReadOnly Property Nome As Object
        Get
            Return Detalhe_Classe_Cliente.Valor_Detalhe
        End Get
    End Property

    ''' <summary>The customer chosen (Detalhe_Cliente).</summary>
    Public ReadOnly Property Cliente As Cli_For
        Get
            Return Detalhe_Cliente.Linha_Detalhe
        End Get
    End Property

    Public Property Ordenacao As String
        Get
            Return _Ordenacao
        End Get
        Set(value As String)
            SetProperty(_Ordenacao, value)
        End Set
    End Property

    ''' <summary>The period chosen; the dates follow it (none for the whole period) and are typed when Personalizado.</summary>
    Public Property Data_Escolhida As String
        Get
            Return _Data_Escolhida
        End Get
        Set(value As String)
            If Not SetProperty(_Data_Escolhida, value) Then Exit Property
            Select Case Chave(value)
                Case Hoje
                    Data_Inicio = Date.Today
                    Data_Fim = Date.Today
                Case Este_Mes
                    Data_Inicio = New Date(Date.Today.Year, Date.Today.Month, 1)
                    Data_Fim = Data_Inicio.Value.AddMonths(1).AddDays(-1)
                Case Personalizado
                Case Else
                    Data_Inicio = Nothing
                    Data_Fim = Nothing
            End Select
            Envia_Propriedade_Alterada("Habilitar_Data_1")
            Envia_Propriedade_Alterada("Habilitar_Data_2")
        End Set
    End Property

    Public Property Data_Inicio As Date?
        Get
            Return _Data_Inicio
        End Get
        Set(value As Date?)
            SetProperty(_Data_Inicio, value)
        End Set
    End Property

    Public Property Data_Fim As Date?
        Get
            Return _Data_Fim
        End Get
        Set(value As Date?)
            SetProperty(_Data_Fim, value)
        End Set
    End Property

    Public ReadOnly Property Habilitar_Data_1 As Boolean
        Get
            Return Chave(Data_Escolhida) = Personalizado
        End Get
    End Property

    Public ReadOnly Property Habilitar_Data_2 As Boolean
        Get
            Return Habilitar_Data_1
        End Get
    End Property

    ''' <summary>False while a search runs.</summary>
    Public Property Pode_Imprimir As Boolean
        Get
            Return _Pode_Imprimir
        End Get
        Set(value As Boolean)
            SetProperty(_Pode_Imprimir, value)
        End Set
    End Property

    ''' <summary>The key of a combo's text (its spaces as underscores).</summary>
    Private Shared Function Chave(Texto As String) As String
        Return If(Texto, "").Trim().Replace(" ", "_")
    End Function

    ''' <summary>The customers with a credit limit of the filters, with what they owe on the open receivables of the period.</summary>
    Public Function Montar_Linhas(Clientes As IQueryable(Of Cli_For), Contas As IQueryable(Of Financeiro_Contas)) As List(Of Linha_Limite_Credito)
        Dim Classe = Chave_Filtro(Detalhe_Classe_Cliente), Cliente = Chave_Filtro(Detalhe_Cliente)
        Dim Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber)
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Dim Tipos_Cheque = Classe_Financeiro_Contas_Filtros_v2.Codigos_Cheque()
        Dim Com_Inicio = Data_Inicio.HasValue, Com_Fim = Data_Fim.HasValue
        Dim Inicio = If(Data_Inicio, Date.Today).Date, Ate = If(Data_Fim, Date.Today).Date.AddDays(1)

        Dim Escolhidos = Clientes.Where(Function(C) C.Limite_Credito > 0 AndAlso (Classe = 0 OrElse C.Ordem_Classe = Classe) AndAlso (Cliente = 0 OrElse C.Ordem = Cliente))
        Dim Devido = (From A In Contas
                      Join C In Escolhidos On A.Ordem_Cli_For Equals C.Ordem
                      Where A.Pagar_Receber = Receber AndAlso A.Situacao = Aberto AndAlso
                            (Not Com_Inicio OrElse A.Data_Emissao >= Inicio) AndAlso (Not Com_Fim OrElse A.Data_Emissao < Ate)
                      Group A By A.Ordem_Cli_For, Cheque = Tipos_Cheque.Contains(A.Tipo) Into Valor = Sum(A.Valor_Total - A.Valor_Pago)).ToList()

        Dim Lidos = Escolhidos.Select(Function(C) New Linha_Limite_Credito With {.Ordem = C.Ordem, .Codigo = C.Codigo, .Nome = C.Nome, .Limite = C.Limite_Credito}).ToList()
        For Each Linha In Lidos
            Dim Ordem = Linha.Ordem
            Linha.Contas_Receber = Devido.Where(Function(D) D.Ordem_Cli_For = Ordem AndAlso Not D.Cheque).Sum(Function(D) D.Valor)
            Linha.Cheques = Devido.Where(Function(D) D.Ordem_Cli_For = Ordem AndAlso D.Cheque).Sum(Function(D) D.Valor)
        Next
        Return Ordenar(Lidos, Ordenacao)
    End Function

    ''' <summary>The customers in the order chosen; by name when none or Credito_Todos.</summary>
    Public Shared Function Ordenar(Linhas As IEnumerable(Of Linha_Limite_Credito), Ordenacao As String) As List(Of Linha_Limite_Credito)
        Select Case Chave(Ordenacao)
            Case Credito_Mais_Usado : Return Linhas.OrderByDescending(Function(L) L.Utilizado).ThenBy(Function(L) L.Nome).ToList()
            Case Credito_Maior_Valor : Return Linhas.OrderByDescending(Function(L) L.Limite).ThenBy(Function(L) L.Nome).ToList()
            Case Credito_Menor_Valor : Return Linhas.OrderBy(Function(L) L.Limite).ThenBy(Function(L) L.Nome).ToList()
            Case Else : Return Linhas.OrderBy(Function(L) L.Nome).ToList()
        End Select
    End Function

    ''' <summary>With Personalizado both dates are required and the final one may not come before the initial one.</summary>
    Public Sub Validar_Periodo()
        If Chave(Data_Escolhida) <> Personalizado Then Exit Sub
        If Not Data_Inicio.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Início", "O campo 'Data Início' deve ser preenchido.")
        If Not Data_Fim.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final", "O campo 'Data Final' deve ser preenchido.")
        If Data_Fim.Value.Date < Data_Inicio.Value.Date Then Throw New Campo_Obrigatorio_Branco("Data Final", "A data final não pode ser anterior à data inicial.")
    End Sub

    ''' <summary>Checks the period, then reads the customers (Linhas).</summary>
    Public Async Function Pesquisar() As Task Implements IRelatorio_Impressao.Pesquisar
        Validar_Periodo()
        Pode_Imprimir = False
        Try
            Linhas = Await Task.Run(Function()
                                        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                                            Return Montar_Linhas(Contexto.Set(Of Cli_For)().AsNoTracking(), Contexto.Set(Of Financeiro_Contas)().AsNoTracking())
                                        End Using
                                    End Function)
        Finally
            Pode_Imprimir = True
        End Try
    End Function

    ''' <summary>Prints the customers read: straight to the printer (Impresso) or in the preview.</summary>
    Public Sub Abrir_Relatorio(Tipo As Relatorios.Enum_Tipo_Impressao) Implements IRelatorio_Impressao.Abrir_Relatorio
        Dim Layout As New Modelo_Relatorio("Limite de Crédito")
        Layout.Coluna("Codigo", "Código").Coluna("Nome", "Cliente").Coluna("Limite", "Limite", "N2", True).
            Coluna("Contas_Receber", "Contas a Receber", "N2", True).Coluna("Cheques", "Cheques", "N2", True).
            Coluna("Utilizado", "Utilizado", "N2", True).Coluna("Disponivel", "Disponível", "N2", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        If Data_Inicio.HasValue AndAlso Data_Fim.HasValue Then
            Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicio.Value.ToString("dd/MM/yyyy") & " a " & Data_Fim.Value.ToString("dd/MM/yyyy")})
        End If
        Layout.Filtro("Classe", Detalhe_Classe_Cliente.Valor_Detalhe)
        Layout.Filtro("Cliente", Detalhe_Cliente.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout, Tipo = Relatorios.Enum_Tipo_Impressao.Impresso)
    End Sub

End Class
