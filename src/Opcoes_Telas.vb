Imports System.ComponentModel

''' <summary>The options the user turns on and off in the screens while the program runs.</summary>
Public Class Opcoes_Telas
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private _Ocultar_Descricao_Produto_Servico As Boolean

    ''' <summary>True while the product/service description is hidden in the movements' item lists.</summary>
    Public Property Ocultar_Descricao_Produto_Servico As Boolean
        Get
            Return _Ocultar_Descricao_Produto_Servico
        End Get
        Set(value As Boolean)
            If _Ocultar_Descricao_Produto_Servico = value Then Return
            _Ocultar_Descricao_Produto_Servico = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Ocultar_Descricao_Produto_Servico"))
        End Set
    End Property

End Class
