''' <summary>The fiscal printer refused or could not do what was asked; the message says why.</summary>
Public Class ImpressoraFiscalException
    Inherits Exception

    Public Sub New(Mensagem As String)
        MyBase.New(Mensagem)
    End Sub

    Public Sub New(Mensagem As String, Interna As Exception)
        MyBase.New(Mensagem, Interna)
    End Sub

End Class
