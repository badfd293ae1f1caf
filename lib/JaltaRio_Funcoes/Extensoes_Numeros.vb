Imports System.Runtime.CompilerServices

''' <summary>Parts of a number.</summary>
Public Module Extensoes_Numeros

    ''' <summary>The integer part of the number, the decimals dropped (8.9 gives 8, -8.9 gives -8).</summary>
    <Extension()>
    Public Function Parte_Inteira(Valor As Double) As Long
        Return CLng(Math.Truncate(Valor))
    End Function

End Module
