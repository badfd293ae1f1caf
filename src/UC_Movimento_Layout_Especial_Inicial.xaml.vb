''' <summary>
''' Declares no members, so this code-behind adds no behavior to the control.
''' </summary>
Public Class UC_Movimento_Layout_Especial_Inicial

End Class
