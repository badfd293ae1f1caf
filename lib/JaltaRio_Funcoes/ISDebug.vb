''' <summary>
''' Writes a caught error, with where it happened, to the debug output.
''' </summary>
Public Module ISDebug

    Public Sub Print(Erro As Exception, Local As String)
        Debug.Print(String.Format("{0:yyyy-MM-dd HH:mm:ss} {1}: {2}", Date.Now, Local, If(Erro Is Nothing, "", Erro.ToString())))
    End Sub

End Module
