''' <summary>
''' Declares a class whose body here holds no members.
''' </summary>
Public Class UC_Teste_Async


End Class
