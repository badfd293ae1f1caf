' Resolves its parent exchange screen from the logical tree and runs its Loaded logic once per
' instance.
Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows
Imports JaltaRio_Funcoes

Public Class UC_Movimento_Troca_Simplificada_Lancar

    Public ReadOnly Property Tela_Pai As Tela_Troca_Simplificada
        Get
            Return Localiza_Logical_Parent(Of Tela_Troca_Simplificada)(Me, Nothing)
        End Get
    End Property

    Private Sub UC_Movimento_Troca_Simplificada_Lancar_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local keeps its value between calls on this instance, so code after the check
        ' runs only on the first Loaded.
        Static _loaded As Boolean
        If _loaded Then Exit Sub
        _loaded = True

    End Sub
End Class
