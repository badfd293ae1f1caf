''' <summary>
''' Declares this report screen class, and this declaration adds no members.
''' </summary>
Public Class Tela_Rel_Markup

End Class
