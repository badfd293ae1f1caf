''' <summary>
''' The fiscal model of a movement's document: its code (55 NF-e, 65 NFC-e, 59 SAT CF-e, 2D ECF
''' coupon ...) and description.
''' </summary>
Public Class Modelo_Documento_Fiscal

    Public Sub New(Codigo As String, Descricao As String)
        Me.Codigo = If(Codigo, "").Trim()
        Me.Descricao = If(Descricao, "")
    End Sub

    Public ReadOnly Property Codigo As String

    Public ReadOnly Property Descricao As String

End Class
