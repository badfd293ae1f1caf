Imports System.Windows
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Classe_Dados.Util
Imports JaltaRio_Funcoes

Partial Public Class Tela_Financeiro_Minha_Lista_Devolucao_Descontados
    Inherits Tela_Financeiro_Minha_Lista_Devolucao

    ''' <summary>
    ''' The payment to the bank of the accounts returned, made on the payment screen the return opened, is written and
    ''' the accounts are returned (the controller's Receber).
    ''' </summary>
    Private Async Sub Processar_Recebimento_Pagamento()
        Controlador_Dados.Formas_Recebimento_Pagamento = _Formas_Recebimento.Controlador
        Await Formas_Recebimento_Confirmou()
    End Sub

End Class
