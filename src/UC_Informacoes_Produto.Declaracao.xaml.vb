''' <summary>
''' Declares an empty public class with no members here.
''' </summary>
Public Class UC_Informacoes_Produto

End Class
