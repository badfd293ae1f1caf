''' <summary>
''' A movement whose items are of type Tipo_Linha, kept by a controller of type Tipo_Controlador_Linha.
''' </summary>
Public MustInherit Class Classe_Movimento(Of Tipo_Linha As Movimento_Item, Tipo_Controlador_Linha As Classe_Movimento_Item(Of Tipo_Linha))
    Inherits Classe_Movimento

    Private ReadOnly _Controlador_Itens As Tipo_Controlador_Linha

    Protected Sub New(Tipo_Tela As S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento, Controlador_Itens As Tipo_Controlador_Linha)
        MyBase.New(Tipo_Tela)
        _Controlador_Itens = Controlador_Itens
        _Controlador_Itens.Controlador_Movimento = Me
    End Sub

    Protected Overrides Function Itens() As Classe_Movimento_Item
        Return _Controlador_Itens
    End Function

    ''' <summary>The items of the movement, typed.</summary>
    Public Shadows ReadOnly Property Controlador_Itens As Tipo_Controlador_Linha
        Get
            Return _Controlador_Itens
        End Get
    End Property

End Class
