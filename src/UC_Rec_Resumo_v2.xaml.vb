' WPF control that finds its enclosing ReceiptPaymentScreen in the visual tree on first read and
' notifies bindings once loaded, so they can reach it.
Imports System.ComponentModel
Imports System.Windows
Imports JaltaRio_Funcoes
Imports S9_Classes
Imports S9_Funcoes

Public Class ReceiptSummaryControl
    Implements INotifyPropertyChanged

    ' VARIAVEIS
    Private _Tela_Pai As ReceiptPaymentScreen

    ' PROPRIEDADES
    Public ReadOnly Property Tela_Pai() As ReceiptPaymentScreen
        Get
            ' A Nothing result is not cached, so the search runs again on the next read.
            If _Tela_Pai Is Nothing Then _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of ReceiptPaymentScreen)(Me, Nothing)
            Return _Tela_Pai
        End Get
    End Property

    ' EVENTOS
    Private Sub UC_Rec_Resumo_v2_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Bindings read before the control joined the tree got Nothing, so this makes them
        ' re-query.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Tela_Pai"))
    End Sub

    ' REGISTROS PROPERTY CHANGED
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
End Class
