' Holds one bindable print-button availability flag and announces each change through
' INotifyPropertyChanged.
Imports System.ComponentModel

Public Class MyListMaintenanceSidePanel
    Implements INotifyPropertyChanged

    Private _Disponibilidade_Botao_Impressao As Boolean
    Public Property Disponibilidade_Botao_Impressao As Boolean
        Get
            Return _Disponibilidade_Botao_Impressao
        End Get
        Set(ByVal value As Boolean)
            ' PropertyChanged is raised on every set, even with an unchanged value, so bound
            ' targets re-read it each time.
            _Disponibilidade_Botao_Impressao = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Disponibilidade_Botao_Impressao"))
        End Set
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

End Class
