Namespace Seguranca
    ''' <summary>An item that can be put in an employee's security list: a screen (Tela, the name the screens check) or a
    ''' single option of the system.</summary>
    Public Class Item_Seguranca
        Public Property Codigo As Integer
        Public Property Opcao As Boolean
        Public Property Grupo As String = ""
        Public Property Tela As String = ""
        Public Property Descricao As String = ""
    End Class
End Namespace
