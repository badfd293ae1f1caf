''' <summary>
''' Máscaras de digitação usadas pelas telas (propriedade Mascara dos campos): 9 = dígito.
''' </summary>
Public Class S9Mascaras

    ''' <summary>Código de cadastro: até cinco dígitos.</summary>
    Public Const Codigo As String = "99999"

    ''' <summary>Data no formato dd/MM/aaaa.</summary>
    Public Const Data As String = "99/99/9999"

End Class
