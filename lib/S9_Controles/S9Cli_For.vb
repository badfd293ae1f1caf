''' <summary>
''' Names the customers/suppliers (table Cli_For) as the source of a lookup field: screens give it
''' by type to a field's Banco_Dados ({x:Type} in XAML).
''' </summary>
Public Class S9Cli_For
End Class
