Namespace Consignacao

    ''' <summary>
    ''' A consignment item would end with a wrong balance (returned or sold more than was sent).
    ''' Item is the row of the list that is wrong, for the screen to select.
    ''' </summary>
    Public Class Saldo_ErradoException
        Inherits Exception

        Public ReadOnly Property Item As Object

        Public Sub New(Item As Object, Mensagem As String)
            MyBase.New(Mensagem)
            Me.Item = Item
        End Sub

    End Class

End Namespace
