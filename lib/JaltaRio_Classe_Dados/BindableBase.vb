Imports System.ComponentModel
Imports System.Runtime.CompilerServices

''' <summary>
''' Base of the entities and of the data classes: tells bound views that a property changed.
''' </summary>
Public MustInherit Class BindableBase
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Stores the value in the field and notifies the property only when the value changed.
    ''' Returns True when it changed.
    ''' </summary>
    Protected Function SetProperty(Of T)(ByRef Campo As T, Valor As T, <CallerMemberName> Optional Propriedade As String = Nothing) As Boolean
        If Object.Equals(Campo, Valor) Then Return False
        Campo = Valor
        Envia_Propriedade_Alterada(Propriedade)
        Return True
    End Function

    ''' <summary>
    ''' Raises PropertyChanged for the named property (an empty name refreshes every binding).
    ''' </summary>
    Public Overridable Sub Envia_Propriedade_Alterada(<CallerMemberName> Optional Propriedade As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Propriedade))
    End Sub

End Class
