''' <summary>
''' Names the branches (table Filiais) as the source of a lookup field: screens give it by type
''' to a field's Banco_Dados ({x:Type} in XAML).
''' </summary>
Public Class S9Filiais
End Class
