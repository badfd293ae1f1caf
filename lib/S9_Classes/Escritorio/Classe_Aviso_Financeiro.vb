Imports System.Data.Entity
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados

''' <summary>
''' A finance notice of the notices board: the open accounts of the current branch (Financeiro_Contas) that the notice
''' selects (Filtrar), due up to today, listed as View_Contas_Receber_Pagar rows with their customer/supplier, and
''' their total (Total).
''' </summary>
Public MustInherit Class Classe_Aviso_Financeiro
    Inherits S9Classe_Dados(Of View_Contas_Receber_Pagar)
    Implements IClasse_Aviso

    Private _Total As Decimal
    Private _Parcela_Selecionada As View_Contas_Receber_Pagar

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The accounts the notice warns about, among the open accounts of the branch.</summary>
    Protected MustOverride Function Filtrar(Contas As IQueryable(Of Financeiro_Contas)) As IQueryable(Of Financeiro_Contas)

    Public Property Total As Decimal
        Get
            Return _Total
        End Get
        Protected Set(value As Decimal)
            SetProperty(_Total, value)
        End Set
    End Property

    ''' <summary>The account the user picked in the notice.</summary>
    Public Property Parcela_Selecionada As View_Contas_Receber_Pagar
        Get
            Return _Parcela_Selecionada
        End Get
        Set(value As View_Contas_Receber_Pagar)
            SetProperty(_Parcela_Selecionada, value)
        End Set
    End Property

    Protected Shared Function Codigo(Valor As System.Enum) As String
        Return Classe_Financeiro_Contas_Filtros_v2.Codigo(Valor)
    End Function

    ''' <summary>Queries the notice again (off the screen's thread).</summary>
    Public Function Atualizar_Aviso() As Task Implements IClasse_Aviso.Atualizar_Aviso
        Return Task.Run(Sub() Preencher())
    End Function

    Public ReadOnly Property Quantidade_Aviso As Integer Implements IClasse_Aviso.Quantidade_Aviso
        Get
            Return If(Lista Is Nothing, 0, Lista.Count)
        End Get
    End Property

    Protected Overridable Sub Preencher()
        Dim Filial = Ordem_Filial_Atual()
        Dim Aberta = Codigo(Situacao_Conta.Em_Aberto)
        Dim Hoje = Date.Today.AddDays(1)
        Dim Linhas As New List(Of View_Contas_Receber_Pagar)
        Using Contexto As New S9DbContext(S9DbContext.Conexao)
            Dim Contas = Contexto.Set(Of Financeiro_Contas)().AsNoTracking().
                Where(Function(C) C.Situacao = Aberta AndAlso C.Ordem_Filial = Filial AndAlso C.Data_Vencimento < Hoje)
            Dim Lidas = Filtrar(Contas).OrderBy(Function(C) C.Data_Vencimento).ToList()
            Dim Ordens = Lidas.Select(Function(C) C.Ordem_Cli_For).Distinct().ToList()
            Dim Nomes = Contexto.Set(Of Cli_For)().AsNoTracking().Where(Function(F) Ordens.Contains(F.Ordem)).
                Select(Function(F) New With {F.Ordem, F.Nome}).ToList().ToDictionary(Function(F) F.Ordem, Function(F) F.Nome)
            For Each C In Lidas
                Dim Nome As String = Nothing
                Nomes.TryGetValue(C.Ordem_Cli_For, Nome)
                Linhas.Add(New View_Contas_Receber_Pagar With {.Ordem = C.Ordem, .Pagar_Receber = C.Pagar_Receber, .Tipo_Conta = C.Tipo_Conta,
                    .Descricao = C.Descricao, .Data_Vencimento = C.Data_Vencimento, .Valor_Total = C.Valor_Total,
                    .Ordem_Cli_For = C.Ordem_Cli_For, .Nome_Cli_For = Nome, .Cheque_Numero = C.Cheque_Numero})
            Next
        End Using
        Inicia_Lista_Nao_Editavel(Of View_Contas_Receber_Pagar)(Linhas)
        Total = Linhas.Sum(Function(L) L.Valor_Total)
        Envia_Propriedade_Alterada(String.Empty)
    End Sub

End Class
