Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Threading

Namespace JaltaRio.Async

    ''' <summary>
    ''' An ObservableCollection that may be changed from any thread: its change notifications are
    ''' raised on the thread (synchronisation context) that created it, where the bound controls live.
    ''' </summary>
    Public Class AsyncObservableCollection(Of T)
        Inherits ObservableCollection(Of T)

        Private ReadOnly _Contexto As SynchronizationContext = SynchronizationContext.Current

        Public Sub New()
        End Sub

        Public Sub New(Itens As IEnumerable(Of T))
            MyBase.New(If(Itens, Enumerable.Empty(Of T)()))
        End Sub

        Protected Overrides Sub OnCollectionChanged(e As NotifyCollectionChangedEventArgs)
            If _Contexto Is Nothing OrElse SynchronizationContext.Current Is _Contexto Then
                MyBase.OnCollectionChanged(e)
            Else
                _Contexto.Send(Sub() MyBase.OnCollectionChanged(e), Nothing)
            End If
        End Sub

        Protected Overrides Sub OnPropertyChanged(e As PropertyChangedEventArgs)
            If _Contexto Is Nothing OrElse SynchronizationContext.Current Is _Contexto Then
                MyBase.OnPropertyChanged(e)
            Else
                _Contexto.Send(Sub() MyBase.OnPropertyChanged(e), Nothing)
            End If
        End Sub

    End Class

End Namespace
