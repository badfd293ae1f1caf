Imports System.Runtime.CompilerServices

''' <summary>
''' Text helpers of the screens. A screen that imports this module reaches its Somente_Numeros before the key filter
''' of the same name in S9_Funcoes.Funcoes (which tells whether a text is all digits).
''' </summary>
Public Module Extensoes_String

    ''' <summary>The digits of the text, in order, without any other character ("" for none).</summary>
    <Extension>
    Public Function Somente_Numeros(Texto As String) As String
        If String.IsNullOrEmpty(Texto) Then Return ""
        Return New String(Texto.Where(Function(C) Char.IsDigit(C)).ToArray())
    End Function

End Module
