''' <summary>
''' Declares the class with an empty body and no behaviour in this code.
''' </summary>
Public Class UC_Transferencia_Filiais_Relatorios

End Class
