Partial Public Class UC_Cotacao_Compra_Enviar_Email

End Class
