Imports System.Threading.Tasks

''' <summary>
''' A sale screen that, during a card payment (TEF), issues the sale's fiscal document and prints the card receipt: the
''' payment flow calls it to send the NFC-e or the SAT CF-e (True when issued), to print the receipt text the card
''' network returned, and to check the stock of the sale before it is closed.
''' </summary>
Public Interface ITEF_Envio_Nota

    Function Enviar_NFCe() As Task(Of Boolean)

    Function Enviar_SAT() As Task(Of Boolean)

    Function Imprimir_Comprovante(Comprovante As String) As Task

    Sub Verifica_Estoque_Movimento()

End Interface
