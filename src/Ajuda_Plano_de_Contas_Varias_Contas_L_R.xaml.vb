''' <summary>
''' Declares this class; its body is empty and defines nothing.
''' </summary>
Public Class Ajuda_Plano_de_Contas_Varias_Contas_L_R

End Class
