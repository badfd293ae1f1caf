''' <summary>A file attached to an e-mail: its path (Caminho) and the name it goes under (Nome).</summary>
Public Class Anexo

    Public Sub New(Caminho As String)
        Me.Caminho = Caminho
    End Sub

    Public ReadOnly Property Caminho As String

    Public ReadOnly Property Nome As String
        Get
            Return IO.Path.GetFileName(Caminho)
        End Get
    End Property

End Class
