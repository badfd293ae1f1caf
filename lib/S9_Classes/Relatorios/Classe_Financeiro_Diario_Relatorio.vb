Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Daily finance report of a branch: for each day of the period with movements of the kinds of operation ticked (not
''' deleted; with Pendencias only those whose finance is not effected yet), the value of each kind, the day's
''' difference between revenues (the exits: sales, transfers, adjustments, free goods, loans and returns going out)
''' and expenses (the entries of the same kinds and the purchases) and, with Saldo, the balance: the previous balance
''' (that difference over the same movements before the period) plus the differences up to the day. Each kind ticked
''' is a column of the report, and so is the balance: at most Limite of them. Pesquisar_Financeiro_Diario reads them and
''' raises Terminou_Pesquisar; Abrir_Relatorio prints them.
''' </summary>
Public Class Classe_Financeiro_Diario_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Event Terminou_Pesquisar()

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")

    Public Property Tipo_Relatorio As Tipo_Relatorio_Financeiro_Diario = Tipo_Relatorio_Financeiro_Diario.Movimentacao
    Public ReadOnly Property Lista_Tipos As Lista_Combo = Ex_Enumeradores.Listar(Of Tipo_Relatorio_Financeiro_Diario)(Nothing)

    ''' <summary>The columns (kinds and balance) that fit side by side beside the date and the difference on a lying page.</summary>
    Public ReadOnly Property Limite As Integer = 8

    ''' <summary>The days read by the last search.</summary>
    Public Property Lista As New List(Of Linha_Financeiro_Diario)
    ''' <summary>The balance before the period, read by the last search.</summary>
    Public Property Saldo_Anterior As Decimal

#Region "Tipos"

    ''' <summary>
    ''' The title of each kind (a box of the screen, a column of Linha_Financeiro_Diario) and the movements it stands for, as
    ''' direction|Operacoes.Tipo: the code its box names, or the operation kind the movement screens test for it.
    ''' </summary>
    Friend Shared ReadOnly Tipos_Movimento As New Dictionary(Of String, (Titulo As String, Chaves As String())) From {
        {"Vendas", ("Vendas", Chaves(Enumerador.Tipos_Operacao.Saida, Enumerador.Operacao_Saida.Venda))},
        {"Compras", ("Compras", Chaves(Enumerador.Tipos_Operacao.Entrada, Enumerador.Operacao_Entrada.Compra, Enumerador.Operacao_Entrada.Entrada_Compra))},
        {"TRS", ("Transferências de Saída", Chaves(Enumerador.Tipos_Operacao.Saida, Enumerador.Operacao_Saida.Transferencia))},
        {"TRE", ("Transferências de Entrada", {"E|TRE"})},
        {"AJS", ("Ajustes de Saída", {"S|AJS"})},
        {"AJE", ("Ajustes de Entrada", {"E|AJE"})},
        {"GRS", ("Grátis de Saída", {"S|GRS"})},
        {"GRE", ("Grátis de Entrada", {"E|GRE"})},
        {"EMS", ("Empréstimos de Saída", {"S|EMS"})},
        {"EME", ("Empréstimos de Entrada", {"E|EME"})},
        {"Devolucao_Saida", ("Devoluções de Saída", Chaves(Enumerador.Tipos_Operacao.Saida, Enumerador.Operacao_Saida.Devolucao))},
        {"Devolucao", ("Devoluções", Chaves(Enumerador.Tipos_Operacao.Entrada, Enumerador.Operacao_Entrada.Devolucao_de_Mercadoria_de_Cliente))}
    }

    Private Shared Function Chaves(Lado As Enumerador.Tipos_Operacao, ParamArray Tipos As [Enum]()) As String()
        Return Tipos.Select(Function(T) CStr(Ex_Enumeradores.Ler_Codigo(Lado)) & "|" & CStr(Ex_Enumeradores.Ler_Codigo(T))).ToArray()
    End Function

    Private ReadOnly _Marcados As New HashSet(Of String)

    Private Function Marcada(<Runtime.CompilerServices.CallerMemberName> Optional Nome As String = Nothing) As Boolean
        Return _Marcados.Contains(Nome)
    End Function

    Private Sub Marcar(Valor As Boolean, <Runtime.CompilerServices.CallerMemberName> Optional Nome As String = Nothing)
        If Valor = _Marcados.Contains(Nome) Then Return
        If Valor Then _Marcados.Add(Nome) Else _Marcados.Remove(Nome)
        Envia_Propriedade_Alterada(Nome)
        Envia_Propriedade_Alterada(NameOf(Contador))
    End Sub

    ''' <summary>The columns ticked: kinds and balance.</summary>
    Public ReadOnly Property Contador As Integer
        Get
            Return _Marcados.Count
        End Get
    End Property

    Public Property Vendas As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Compras As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property TRS As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property TRE As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property AJS As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property AJE As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property GRS As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property GRE As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property EMS As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property EME As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Devolucao_Saida As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Devolucao As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Saldo As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    ''' <summary>The kinds ticked, in the order of the report's columns.</summary>
    Private Function Tipos_Marcados() As List(Of KeyValuePair(Of String, (Titulo As String, Chaves As String())))
        Return Tipos_Movimento.Where(Function(T) _Marcados.Contains(T.Key)).ToList()
    End Function

#End Region

    ''' <summary>Checks the choices under the field names the screen marks.</summary>
    Public Sub Validar()
        Validar_Periodo()
        If Chave_Filtro(Detalhe_Filial) = 0 Then
            Throw New Campo_Incorreto("Filial Acesso", If(String.IsNullOrWhiteSpace(Convert.ToString(Detalhe_Filial.Valor_Chave)), "Informe a filial.", "Filial não encontrada."))
        End If
        If Tipos_Marcados().Count = 0 Then Throw New Campo_Incorreto("Limite", "Marque ao menos um tipo de movimento.")
        If Contador > Limite Then Throw New Campo_Incorreto("Limite", "Marque no máximo " & Limite & " colunas.")
    End Sub

    ''' <summary>
    ''' The days of the period with movements of the kinds ticked (each movement as its date, direction "E"/"S", kind of
    ''' operation and value), in date order, with their balances; the movements before the period make Saldo_Anterior,
    ''' those after it are left out.
    ''' </summary>
    Public Function Totalizar(Movimentos As IEnumerable(Of (Data As Date, Entrada_Saida As String, Tipo As String, Valor As Decimal))) As List(Of Linha_Financeiro_Diario)
        Dim Saida = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
        Dim Marcados = Tipos_Marcados()
        Dim Inicio = Data_Inicial.Value.Date, Fim = Data_Final.Value.Date
        Dim Dias As New SortedDictionary(Of Date, Linha_Financeiro_Diario)
        Saldo_Anterior = 0D
        For Each M In Movimentos
            Dim Chave = If(M.Entrada_Saida, "").Trim() & "|" & If(M.Tipo, "").Trim()
            Dim Tipo = Marcados.FirstOrDefault(Function(T) T.Value.Chaves.Contains(Chave)).Key
            If Tipo Is Nothing OrElse M.Data.Date > Fim Then Continue For
            Dim Diferenca = If(If(M.Entrada_Saida, "").Trim() = Saida, M.Valor, -M.Valor)
            If M.Data.Date < Inicio Then
                Saldo_Anterior += Diferenca
                Continue For
            End If
            Dim Linha As Linha_Financeiro_Diario = Nothing
            If Not Dias.TryGetValue(M.Data.Date, Linha) Then
                Linha = New Linha_Financeiro_Diario With {.Data = M.Data.Date}
                Dias(Linha.Data) = Linha
            End If
            Dim Propriedade = GetType(Linha_Financeiro_Diario).GetProperty(Tipo)
            Propriedade.SetValue(Linha, CDec(Propriedade.GetValue(Linha)) + M.Valor)
            Linha.Diferenca += Diferenca
        Next
        Dim Acumulado = Saldo_Anterior
        For Each Linha In Dias.Values
            Acumulado += Linha.Diferenca
            Linha.Saldo = Acumulado
        Next
        Return Dias.Values.ToList()
    End Function

    ''' <summary>Checks the choices, reads the movements of the branch and totals them by day (Lista); Terminou_Pesquisar follows.</summary>
    Public Sub Pesquisar_Financeiro_Diario()
        Validar()
        Dim Filial = Chave_Filtro(Detalhe_Filial)
        Dim Pendencias = Tipo_Relatorio = Tipo_Relatorio_Financeiro_Diario.Pendencias
        Dim Com_Anterior = Saldo
        Dim Inicio = Data_Inicial.Value.Date, Fim = Data_Final.Value.Date.AddDays(1)
        Dim Codigos = Tipos_Marcados().SelectMany(Function(T) T.Value.Chaves).Select(Function(C) C.Substring(C.IndexOf("|"c) + 1)).Distinct().ToList()
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Lidos = (From M In Contexto.Set(Of Movimento)().AsNoTracking()
                         Join V In Contexto.Set(Of View_Movimento_Pesquisa)() On V.Ordem_Movimento Equals M.Ordem
                         Join O In Contexto.Set(Of Operacoes)() On V.Ordem_Operacao Equals O.Ordem
                         Where M.Ordem_Filial = Filial AndAlso Not M.Apagado AndAlso
                               (Com_Anterior OrElse M.Data >= Inicio) AndAlso M.Data < Fim AndAlso Codigos.Contains(O.Tipo) AndAlso
                               (Not Pendencias OrElse Not V.Financeiro_Efetivado)
                         Select M.Data, M.Entrada_Saida, O.Tipo, M.Preco_Final_Somado).ToList()
            Lista = Totalizar(Lidos.Where(Function(L) L.Data.HasValue).Select(Function(L) (L.Data.Value, L.Entrada_Saida, L.Tipo, L.Preco_Final_Somado)))
        End Using
        RaiseEvent Terminou_Pesquisar()
    End Sub

    ''' <summary>Prints the days read (Lista): one column per kind ticked with its totals, the difference and, with Saldo, the balance.</summary>
    Public Sub Abrir_Relatorio()
        Dim Layout As New Modelo_Relatorio("Financeiro Diário" & If(Tipo_Relatorio = Tipo_Relatorio_Financeiro_Diario.Pendencias, " - Pendências", ""))
        Layout.Coluna("Data", "Data", "dd/MM/yyyy")
        For Each Tipo In Tipos_Marcados()
            Layout.Coluna(Tipo.Key, Tipo.Value.Titulo, "N2", True)
        Next
        Layout.Coluna("Diferenca", "Diferença", "N2", True)
        If Saldo Then Layout.Coluna("Saldo", "Saldo", "N2")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        If Saldo Then Layout.Filtro("Saldo anterior", Saldo_Anterior, "N2")
        Layout.Paisagem = Layout.Colunas.Count > 6
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Lista, Layout)
    End Sub

End Class
