Imports System.Windows.Input

''' <summary>
''' The busy mouse pointer over the whole program from its creation until Dispose, which puts back the pointer
''' there was before.
''' </summary>
Public Class Classe_WaitCursor
    Implements IDisposable

    Private ReadOnly _Anterior As Cursor

    Public Sub New()
        _Anterior = Mouse.OverrideCursor
        Mouse.OverrideCursor = Cursors.Wait
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Mouse.OverrideCursor = _Anterior
    End Sub

End Class
