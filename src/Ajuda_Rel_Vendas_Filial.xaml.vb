''' <summary>
''' Empty partial class for its XAML view; it declares no members of its own.
''' </summary>
Public Class Ajuda_Rel_Vendas_Filial

End Class
