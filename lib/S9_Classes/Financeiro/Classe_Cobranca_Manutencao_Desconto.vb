Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>A discount granted on a call: its value, given to each account chosen (up to its value), and until when it holds.</summary>
Public Class Classe_Cobranca_Manutencao_Desconto
    Inherits Classe_Cobranca_Manutencao_Passo_Basico

    Private _Valor_Desconto As Decimal
    Private _Data_Validade As Date?

    Public Sub New(Controlador As Classe_Cobranca_Manutencao)
        MyBase.New(Controlador)
    End Sub

    Public Property Valor_Desconto As Decimal
        Get
            Return _Valor_Desconto
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Desconto, value)
        End Set
    End Property

    Public Property Data_Validade As Date?
        Get
            Return _Data_Validade
        End Get
        Set(value As Date?)
            SetProperty(_Data_Validade, value)
        End Set
    End Property

    ''' <summary>
    ''' Gives the accounts the discount (each up to its value) and takes their step, the history telling the
    ''' discount and until when it holds.
    ''' </summary>
    Public Sub Concede_Desconto(Contas As IEnumerable(Of View_Financeiro_Cobranca_Passos))
        If Valor_Desconto <= 0 Then Throw New Campo_Obrigatorio_Branco("Valor do Desconto", "O campo 'Valor do Desconto' deve ser preenchido.")
        If Not Data_Validade.HasValue Then Throw New Campo_Obrigatorio_Branco("Data de Validade", "O campo 'Data de Validade' deve ser preenchido.")
        Dim Lista = If(Contas, Enumerable.Empty(Of View_Financeiro_Cobranca_Passos)()).ToList()
        Dim Ordens = Lista.Select(Function(C) C.Ordem_Conta).Distinct().ToList()
        Using Contexto = Classe_Cobranca_Manutencao.Conectar()
            For Each Conta In Contexto.Set(Of Financeiro_Contas)().Where(Function(C) Ordens.Contains(C.Ordem)).ToList()
                Conta.Valor_Desconto = Math.Min(Valor_Desconto, Conta.Valor_Base)
            Next
            Contexto.SaveChanges()
        End Using
        Dim Texto = "Desconto de " & Valor_Desconto.ToString("N2") & " concedido até " & Data_Validade.Value.ToString("dd/MM/yyyy") & "." &
                    If(String.IsNullOrWhiteSpace(Historico), "", " " & Historico)
        Classe_Cobranca_Manutencao.Concluir_Passos(Lista, Texto)
    End Sub

End Class
