''' <summary>
''' Empty partial class for its XAML view; it declares no members of its own.
''' </summary>
Public Class Ajuda_Rel_Venda_Tipo

End Class
