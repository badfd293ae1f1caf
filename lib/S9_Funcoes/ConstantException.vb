''' <summary>Texts of the errors the program reports.</summary>
Public Class ConstantException

    ''' <summary>The error the user sends by hand from the error dialog.</summary>
    Public Const msg_Erro_Manual As String = "Erro enviado pelo usuário."

End Class
