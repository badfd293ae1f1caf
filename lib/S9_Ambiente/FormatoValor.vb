''' <summary>
''' Display formats of values shared by the screens' fields.
''' </summary>
Public Class FormatoValor

    ''' <summary>Format of a money value shown in a numeric field: two decimals with thousands separators.</summary>
    Public Const Formato_Padrao_TextBoxNumerico As String = "N2"

End Class
