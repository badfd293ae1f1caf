''' <summary>Kind of number a numeric text field accepts (JaltaRioTextBox.TipoNumero).</summary>
Public Enum TiposNumericos
    Inteiro
    [Decimal]
End Enum
