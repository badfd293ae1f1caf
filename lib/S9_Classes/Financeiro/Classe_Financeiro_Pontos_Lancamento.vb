Imports System.Data.Entity
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The manual entry of a customer's loyalty points (screen LoyaltyPointsScreen): at the current branch, an entry adds
''' (Valor_Dif "+") or takes (Valor_Dif "-") Valor points from the customer, with a description. The customer's
''' balance is the sum of his entries (Saldo); when the loyalty settings give the points a validity, the points
''' added expire that many days after their entry and points taken come off the oldest still valid. No more than
''' the balance can be taken.
''' </summary>
Public Class Classe_Financeiro_Pontos_Lancamento
    Inherits S9Classe_Dados(Of Fidelidade_Pontos)

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais, Fidelidade_Pontos)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cli_For As New Detalhes_Sub_Tabela(Of Cli_For, Fidelidade_Pontos)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Private _Descricao As String = ""
    Public Property Descricao As String
        Get
            Return _Descricao
        End Get
        Set(value As String)
            SetProperty(_Descricao, value)
        End Set
    End Property

    Private _Valor_Dif As String = ""
    ''' <summary>"+" adds the points, "-" takes them ("": not chosen).</summary>
    Public Property Valor_Dif As String
        Get
            Return _Valor_Dif
        End Get
        Set(value As String)
            SetProperty(_Valor_Dif, If(value, ""))
        End Set
    End Property

    Private _Valor As Decimal
    ''' <summary>The points added or taken.</summary>
    Public Property Valor As Decimal
        Get
            Return _Valor
        End Get
        Set(value As Decimal)
            SetProperty(_Valor, value)
        End Set
    End Property

    Public Sub New(Tela_Origem As Tela_De_Origem)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Nova_Linha()
    End Sub

    ''' <summary>The entries are made at the current branch.</summary>
    Private Sub Filial_Atual()
        If Ambiente.Filial_Atual.Instancia IsNot Nothing Then Detalhe_Filial.Valor_Salvar = Ambiente.Filial_Atual.Instancia.Ordem
    End Sub

    ''' <summary>A blank entry: the customer, description, kind and points cleared, at the current branch.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Detalhe_Cli_For.Inicializar()
        Descricao = ""
        Valor_Dif = ""
        Valor = 0D
        Filial_Atual()
    End Sub

    ''' <summary>
    ''' The points balance of a customer's entries on the day Data: their sum; with Validade_Dias above zero, points
    ''' added count only until that many days after their entry, and points taken come off the oldest still valid.
    ''' </summary>
    Public Shared Function Saldo(Lancamentos As IEnumerable(Of Fidelidade_Pontos), Validade_Dias As Decimal, Data As Date) As Decimal
        If Validade_Dias <= 0 Then Return Lancamentos.Sum(Function(L) L.Pontos)
        Dim Datas As New List(Of Date)
        Dim Restos As New List(Of Decimal)
        Dim Expirar = Sub(Dia As Date)
                          While Datas.Count > 0 AndAlso Datas(0).AddDays(CDbl(Validade_Dias)) < Dia
                              Datas.RemoveAt(0)
                              Restos.RemoveAt(0)
                          End While
                      End Sub
        For Each Lancamento In Lancamentos.OrderBy(Function(L) L.Data).ThenBy(Function(L) L.Ordem)
            Expirar(Lancamento.Data)
            If Lancamento.Pontos >= 0 Then
                Datas.Add(Lancamento.Data)
                Restos.Add(Lancamento.Pontos)
            Else
                Dim Resta = -Lancamento.Pontos
                While Resta > 0 AndAlso Restos.Count > 0
                    Dim Parte = Math.Min(Resta, Restos(0))
                    Restos(0) -= Parte
                    Resta -= Parte
                    If Restos(0) = 0 Then
                        Datas.RemoveAt(0)
                        Restos.RemoveAt(0)
                    End If
                End While
            End If
        Next
        Expirar(Data)
        Return Restos.Sum()
    End Function

    ''' <summary>
    ''' The points balance of the customer Ordem_Cli_For today (Saldo of his entries, but the entry Excluir_Ordem when
    ''' given), with the validity of the loyalty settings given (read when not given).
    ''' </summary>
    Public Shared Function Saldo_Cliente(Ordem_Cli_For As Integer, Optional Excluir_Ordem As Integer = 0,
                                         Optional Configuracoes As Classe_Configuracoes_Fidelidade = Nothing) As Decimal
        If Configuracoes Is Nothing Then
            Configuracoes = New Classe_Configuracoes_Fidelidade
            Configuracoes.Pesquisar(NameOf(Configuracoes.Validade_Pontos))
        End If
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Lancamentos = Contexto.Set(Of Fidelidade_Pontos)().AsNoTracking().Where(Function(L) L.Ordem_Cli_For = Ordem_Cli_For AndAlso (Excluir_Ordem = 0 OrElse L.Ordem <> Excluir_Ordem)).ToList()
            Return Saldo(Lancamentos, Configuracoes.Validade_Pontos, Date.Today)
        End Using
    End Function

    ''' <summary>
    ''' The signed points of an entry of Valor points of the kind Valor_Dif ("+" adds, "-" takes); taking more than the
    ''' balance Saldo is refused (Campo_Incorreto, Valor).
    ''' </summary>
    Public Shared Function Pontos_Lancamento(Valor_Dif As String, Valor As Decimal, Saldo As Decimal) As Decimal
        If Valor_Dif = "+" Then Return Valor
        If Valor > Saldo Then Throw New Campo_Incorreto("Valor", "O saldo de pontos do cliente (" & Saldo.ToString("N3") & ") é menor que os pontos a retirar.")
        Return -Valor
    End Function

    ''' <summary>
    ''' Writes the entry: branch, customer, description, kind (add or take) and points above zero are required; points
    ''' taken may not pass the customer's balance.
    ''' </summary>
    Public Overrides Sub Gravar_Linha()
        Dim Filial = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Filial)
        Dim Cli_For = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Cli_For)
        If Filial = 0 Then Throw New Campo_Obrigatorio_Branco("Filial")
        If Cli_For = 0 Then Throw New Campo_Obrigatorio_Branco(Ex_Enumeradores.Ler_Nome(Enumerador.Tipos_Cliente.Cliente))
        If String.IsNullOrWhiteSpace(Descricao) Then Throw New Campo_Obrigatorio_Branco("Descrição")
        If Valor_Dif <> "+" AndAlso Valor_Dif <> "-" Then Throw New Campo_Obrigatorio_Branco("Tipo")
        If Valor <= 0 Then Throw New Campo_Obrigatorio_Branco("Valor")

        If Linha Is Nothing Then MyBase.Nova_Linha()
        Dim Saldo_Atual = If(Valor_Dif = "-", Saldo_Cliente(Cli_For, Linha.Ordem), 0D)

        Linha.Pontos = Pontos_Lancamento(Valor_Dif, Valor, Saldo_Atual)
        Linha.Ordem_Filial = Filial
        Linha.Ordem_Cli_For = Cli_For
        Linha.Descricao = Descricao
        If Linha.Data = Date.MinValue Then Linha.Data = Date.Today
        MyBase.Gravar_Linha()
    End Sub

End Class
