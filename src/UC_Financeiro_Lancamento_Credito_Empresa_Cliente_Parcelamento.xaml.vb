''' <summary>
''' Declares the class with an empty body, adding no members or event handlers here.
''' </summary>
Public Class UC_Financeiro_Lancamento_Credito_Empresa_Cliente_Parcelamento
End Class
