''' <summary>The call or collector's visit step of the collection: what was agreed (Historico), recorded by Confirmar_Passo.</summary>
Public Class Classe_Cobranca_Manutencao_Passo_Ligacao_Visita
    Inherits Classe_Cobranca_Manutencao_Passo_Basico

    Public Sub New(Controlador As Classe_Cobranca_Manutencao)
        MyBase.New(Controlador)
    End Sub

    ''' <summary>The contract of the step, as the contract web service (Classe_Controle_Contas) knows it; no data of the program holds one.</summary>
    Public Property Contrato As String = ""

    ''' <summary>The contract's account chosen, as the contract web service returns it (with its company data); none, the service is not reached.</summary>
    Public Property Selecionada As Object

    ''' <summary>Takes the step on the accounts chosen with the history typed (required).</summary>
    Public Function Confirmar_Passo() As Task
        Validar_Historico()
        Return Concluir()
    End Function

End Class
