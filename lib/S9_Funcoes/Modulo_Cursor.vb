Imports System.Windows.Input

''' <summary>The busy mouse pointer over the whole program while something is searched.</summary>
Public Module Modulo_Cursor

    Public Sub Cursor_Ocupado()
        Mouse.OverrideCursor = Cursors.Wait
    End Sub

    Public Sub Cursor_Normal()
        Mouse.OverrideCursor = Nothing
    End Sub

End Module
