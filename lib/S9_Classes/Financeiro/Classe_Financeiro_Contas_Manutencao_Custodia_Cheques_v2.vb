Imports S9_Ambiente.Enumerador.Financeiro

''' <summary>The cheques sent to a bank in custody, with the bank's charges as a payable.</summary>
Public Class Classe_Financeiro_Contas_Manutencao_Custodia_Cheques_v2
    Inherits Classe_Financeiro_Contas_Manutencao_Desconto_Custodia_v2

    Public Sub New(Tipo_RecPag As Pagar_Receber, Tela_Origem As Tela_De_Origem)
        MyBase.New(Tipo_RecPag, Tela_Origem)
    End Sub

    ''' <summary>
    ''' Puts the cheques chosen in custody at the bank (Validar_Dados first). True when they were written; the next batch
    ''' then starts as a new custody does, with no history and on today's date.
    ''' </summary>
    Public Async Function Custodiar_Cheques_Selecionados(Cheques As IEnumerable) As Task(Of Boolean)
        If Not Await Enviar_Ao_Banco(Cheques, Situacao_Conta.EM_CUSTODIA, "Tarifa de custódia de cheques") Then Return False
        Descricao_Historico = Nothing
        Data_Quitacao = Date.Today
        Return True
    End Function

End Class
