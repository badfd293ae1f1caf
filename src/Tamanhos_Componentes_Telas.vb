Imports System.ComponentModel

''' <summary>The sizes of the screens' parts that the user changes, kept while the program runs.</summary>
Public Class Tamanhos_Componentes_Telas
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private _Altura_Cabecalho_Busca As GridLength = GridLength.Auto

    ''' <summary>The height of the search header of the movement searches (its own height until the user changes it).</summary>
    Public Property Altura_Cabecalho_Busca As GridLength
        Get
            Return _Altura_Cabecalho_Busca
        End Get
        Set(value As GridLength)
            If _Altura_Cabecalho_Busca = value Then Return
            _Altura_Cabecalho_Busca = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Altura_Cabecalho_Busca"))
        End Set
    End Property

End Class
