''' <summary>
''' The finance of a sale: its receivable accounts with their slips' data (Controlador_Financeiro_Contas), read from
''' the movement's financial order on first use.
''' </summary>
Public Class Classe_Movimento_Saida_Financeiro

    Private _Controlador_Financeiro_Contas As Classe_Financeiro_Contas_Boletos

    Public Sub New(Ordem_Financeiro As Integer)
        Me.Ordem_Financeiro = Ordem_Financeiro
    End Sub

    ''' <summary>The movement's financial order (Movimento.Ordem_Financeiro).</summary>
    Public ReadOnly Property Ordem_Financeiro As Integer

    ''' <summary>The receivable accounts of the financial order.</summary>
    Public ReadOnly Property Controlador_Financeiro_Contas As Classe_Financeiro_Contas_Boletos
        Get
            If _Controlador_Financeiro_Contas Is Nothing Then
                _Controlador_Financeiro_Contas = New Classe_Financeiro_Contas_Boletos
                _Controlador_Financeiro_Contas.Pesquisar_Por_Ordem_Pai(Ordem_Financeiro)
            End If
            Return _Controlador_Financeiro_Contas
        End Get
    End Property

End Class
