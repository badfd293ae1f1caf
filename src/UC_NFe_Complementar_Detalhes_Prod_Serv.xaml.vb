''' <summary>
''' Empty code-behind class for this control; it adds no fields or methods.
''' </summary>
Public Class UC_NFe_Complementar_Detalhes_Prod_Serv

End Class
