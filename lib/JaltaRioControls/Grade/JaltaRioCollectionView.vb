Imports System.Collections

''' <summary>
''' The view over a grid's rows whose current item can be set: setting it moves the current position to that
''' row, and Nothing moves it before the first row.
''' </summary>
Public Class JaltaRioCollectionView
    Inherits ListCollectionView

    Public Sub New(Lista As IList)
        MyBase.New(Lista)
    End Sub

    Public Shadows Property CurrentItem As Object
        Get
            Return MyBase.CurrentItem
        End Get
        Set(value As Object)
            If value Is Nothing Then
                MoveCurrentToPosition(-1)
            Else
                MoveCurrentTo(value)
            End If
        End Set
    End Property

End Class
