Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Future cash flow: the open accounts to receive and to pay of the branch chosen (all when none) falling due in the
''' period, of the kinds ticked (accounts, cards, cheques), day by day with the running balance from the initial
''' balance (typed, or read from the bank entries before the period by Pesquisa_Saldo). Corporate: an approximate
''' sales value is added on each day the company works (weekdays, Saturdays and Sundays when ticked, holidays of the
''' branch not when they are hidden); a day not worked is listed only when something falls due on it. Sintetico: one
''' line per day; Analitico: each account under its day. Imprimir reads the lines and prints them.
''' </summary>
Public Class Classe_Fluxo_Caixa_Relatorio
    Inherits Classe_Relatorio_Periodo
    Implements IClasse_Fluxo_Caixa_Relatorio

    Public Event Pesquisa_Concluida(ex As Exception) Implements IClasse_Fluxo_Caixa_Relatorio.Pesquisa_Concluida

    Public Sub New()
        MyBase.New(Date.Today, Date.Today.AddDays(30))
    End Sub

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Private ReadOnly _Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")

    Public ReadOnly Property Detalhe_Filial As Object Implements IClasse_Fluxo_Caixa_Relatorio.Detalhe_Filial
        Get
            Return _Detalhe_Filial
        End Get
    End Property

    Public ReadOnly Property Lista_Tipos As Tipo_Relatorios_Contas() = {Tipo_Relatorios_Contas.Sintetico, Tipo_Relatorios_Contas.Analitico}

    Private _Tipo As [Enum] = Tipo_Relatorios_Contas.Sintetico
    Public Property Tipo As [Enum] Implements IClasse_Fluxo_Caixa_Relatorio.Tipo
        Get
            Return _Tipo
        End Get
        Set(value As [Enum])
            SetProperty(_Tipo, value)
        End Set
    End Property

    Private _Saldo_Inicial As Decimal
    Public Property Saldo_Inicial As Decimal
        Get
            Return _Saldo_Inicial
        End Get
        Set(value As Decimal)
            SetProperty(_Saldo_Inicial, value)
        End Set
    End Property

    Public Property Valor_Aproximado As Decimal
    Public Property Contas As Boolean = True
    Public Property Cartoes As Boolean = True
    Public Property Cheques As Boolean = True
    Public Property Trabalha_Sabados As Boolean
    Public Property Trabalha_Domingos As Boolean
    Public Property Ocultar_Feriados As Boolean

    ''' <summary>The days read by the last Imprimir.</summary>
    Public Property Linhas As New List(Of Linha_Fluxo_Caixa)

    ''' <summary>A branch code that finds no branch is refused; the dates and kind required; the Corporate options only there.</summary>
    Public Sub Validar()
        If Chave_Filtro(_Detalhe_Filial) = 0 AndAlso Convert.ToString(_Detalhe_Filial.Valor_Chave).Trim() <> "" Then Throw New Campo_Incorreto("Filial Acesso", "Filial não encontrada.")
        Validar_Periodo()
        If Tipo Is Nothing Then Throw New Campo_Obrigatorio_Branco("Tipo", "O campo 'Tipo' deve ser preenchido.")
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            If Valor_Aproximado <> 0 Then Throw New Campo_Corporate("Valor aproximado vendas", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate)
            If Trabalha_Sabados Then Throw New Campo_Corporate("Empresa Trabalha Sabado", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate)
            If Trabalha_Domingos Then Throw New Campo_Corporate("Empresa Trabalha Domingo", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate)
            If Ocultar_Feriados Then Throw New Campo_Corporate("Ocultar Feriados", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate)
        End If
    End Sub

    ''' <summary>The initial balance: what the bank entries of the branch's cash flow dated before the period add up to.</summary>
    Public Sub Pesquisa_Saldo() Implements IClasse_Fluxo_Caixa_Relatorio.Pesquisa_Saldo
        If Not Data_Inicial.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial", "O campo 'Data Inicial' deve ser preenchido.")
        Dim Filial = Chave_Filtro(_Detalhe_Filial), Inicio = Data_Inicial.Value.Date
        Dim Credito = Classe_Financeiro_Contas_Filtros_v2.Codigo(Credito_Debito.Credito)
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Lancamentos = Contexto.Set(Of Financeiro_Contas_Bancarias_Lancamentos)().AsNoTracking().
                Where(Function(L) L.Data_Emissao < Inicio AndAlso (Filial = 0 OrElse L.Ordem_Filial = Filial)).
                Select(Function(L) New With {L.Credito_Debito, L.Valor}).ToList()
            Saldo_Inicial = Lancamentos.Sum(Function(L) If(L.Credito_Debito = Credito, L.Valor, -L.Valor))
        End Using
    End Sub

    ''' <summary>
    ''' The days of the period with the accounts of the kinds ticked falling due on them (what is still open of each),
    ''' the approximate sales of the days worked and the balance from Saldo_Inicial. Nomes: customer/supplier by Ordem.
    ''' </summary>
    Public Function Montar_Fluxo(Lista As IEnumerable(Of Financeiro_Contas), Feriados As IEnumerable(Of Date),
                                 Optional Nomes As IDictionary(Of Integer, String) = Nothing) As List(Of Linha_Fluxo_Caixa)
        Dim Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber)
        Dim Tipos_Cartao = Classe_Financeiro_Contas_Filtros_v2.Codigos_Cartao()
        Dim Tipos_Cheque = Classe_Financeiro_Contas_Filtros_v2.Codigos_Cheque()
        Dim Tipo_De = Function(C As Financeiro_Contas) If(Tipos_Cartao.Contains(C.Tipo), "Cartão", If(Tipos_Cheque.Contains(C.Tipo), "Cheque", "Conta"))
        Dim Marcadas = Lista.Where(Function(C) C.Data_Vencimento.HasValue AndAlso
                                               If(Tipo_De(C) = "Cartão", Cartoes, If(Tipo_De(C) = "Cheque", Cheques, Contas))).ToList()
        Dim Dias_Feriado = New HashSet(Of Date)(Feriados.Select(Function(F) F.Date))
        Dim Saldo = Saldo_Inicial
        Dim Dias As New List(Of Linha_Fluxo_Caixa)
        Dim Dia = Data_Inicial.Value.Date
        While Dia <= Data_Final.Value.Date
            Dim Data = Dia
            Dim Do_Dia = Marcadas.Where(Function(C) C.Data_Vencimento.Value.Date = Data).
                OrderBy(Function(C) If(C.Pagar_Receber = Receber, 0, 1)).ThenBy(Function(C) C.Ordem).ToList()
            Dim Trabalha = (Dia.DayOfWeek <> DayOfWeek.Saturday OrElse Trabalha_Sabados) AndAlso (Dia.DayOfWeek <> DayOfWeek.Sunday OrElse Trabalha_Domingos) AndAlso
                           Not (Ocultar_Feriados AndAlso Dias_Feriado.Contains(Dia))
            If Trabalha OrElse Do_Dia.Count > 0 Then
                Dim Linha As New Linha_Fluxo_Caixa With {.Data = Dia}
                For Each C In Do_Dia
                    Dim Valor = C.Valor_Total - C.Valor_Pago
                    Dim Nome As String = Nothing
                    If Nomes IsNot Nothing Then Nomes.TryGetValue(C.Ordem_Cli_For, Nome)
                    Dim Conta As New Linha_Fluxo_Caixa With {.Data = Dia, .Tipo = Tipo_De(C), .Cli_For = Nome, .Descricao = C.Descricao}
                    If C.Pagar_Receber = Receber Then Conta.Receber = Valor Else Conta.Pagar = Valor
                    Saldo += Conta.Receber - Conta.Pagar
                    Conta.Saldo = Saldo
                    Linha.Contas.Add(Conta)
                Next
                If Trabalha AndAlso Valor_Aproximado <> 0 Then
                    Saldo += Valor_Aproximado
                    Linha.Contas.Add(New Linha_Fluxo_Caixa With {.Data = Dia, .Descricao = "Vendas aproximadas", .Vendas = Valor_Aproximado, .Saldo = Saldo})
                End If
                Linha.Receber = Linha.Contas.Sum(Function(C) C.Receber)
                Linha.Pagar = Linha.Contas.Sum(Function(C) C.Pagar)
                Linha.Vendas = Linha.Contas.Sum(Function(C) C.Vendas)
                Linha.Saldo = Saldo
                Dias.Add(Linha)
            End If
            Dia = Dia.AddDays(1)
        End While
        Return Dias
    End Function

    Private Sub Pesquisar()
        Dim Filial = Chave_Filtro(_Detalhe_Filial)
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Dim Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber)
        Dim Pagar = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Pagar)
        Dim De = Data_Inicial.Value.Date, Ate = Data_Final.Value.Date.AddDays(1)
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Lista = Contexto.Set(Of Financeiro_Contas)().AsNoTracking().
                Where(Function(C) C.Situacao = Aberto AndAlso (C.Pagar_Receber = Receber OrElse C.Pagar_Receber = Pagar) AndAlso
                                  C.Data_Vencimento >= De AndAlso C.Data_Vencimento < Ate AndAlso (Filial = 0 OrElse C.Ordem_Filial = Filial)).ToList()
            Dim Ordens = Lista.Select(Function(C) C.Ordem_Cli_For).Distinct().ToList()
            Dim Nomes = Contexto.Set(Of Cli_For)().AsNoTracking().Where(Function(F) Ordens.Contains(F.Ordem)).
                Select(Function(F) New With {F.Ordem, F.Nome}).ToList().ToDictionary(Function(F) F.Ordem, Function(F) F.Nome)
            Dim Feriados As New List(Of Date)
            If Ocultar_Feriados Then
                Feriados = Contexto.Set(Of Feriados)().AsNoTracking().
                    Where(Function(F) (Filial = 0 OrElse F.Ordem_Filial = Filial) AndAlso F.Data_Feriado >= De AndAlso F.Data_Feriado < Ate).
                    Select(Function(F) F.Data_Feriado.Value).ToList()
            End If
            Linhas = Montar_Fluxo(Lista, Feriados, Nomes)
        End Using
    End Sub

    ''' <summary>Checks the fields, reads the days (off the screen's thread), tells the end and opens the report.</summary>
    Public Async Function Imprimir() As Task Implements IClasse_Fluxo_Caixa_Relatorio.Imprimir
        Validar()
        Await Task.Run(Sub() Pesquisar())
        RaiseEvent Pesquisa_Concluida(Nothing)
        Dim Analitico = CType(Tipo, Tipo_Relatorios_Contas) = Tipo_Relatorios_Contas.Analitico
        Dim Layout As New Rel_Cre_Cli_Fluxo_Caixa_Futuro(Analitico, Valor_Aproximado <> 0)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Filtro("Filial", _Detalhe_Filial.Valor_Detalhe)
        Layout.Cabecalho.Add(New Campo_Relatorio("Saldo inicial", "N2") With {.Value = Saldo_Inicial})
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(If(Analitico, Linhas.SelectMany(Function(D) D.Contas).ToList(), Linhas), Layout)
    End Function

End Class
