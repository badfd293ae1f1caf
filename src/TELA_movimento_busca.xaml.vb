' Abstract base for movement search screens that only publishes notifications: the
' Exibe_Grade_Prod_Serv property and the public Envia_ helpers each raise one event, so derived
' screens or their callers trigger binding refreshes, item selection and hide completion by
' calling these helpers.
Imports S9_Classe_Dados
Imports System.ComponentModel
Imports JaltaRioControls

Public MustInherit Class MovementSearchScreen
    Implements INotifyPropertyChanged

#Region "Declarações"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Event Item_Selecionado(ByVal Validar_Checkout As Boolean, ByVal Localizado As Boolean)

    Public Event Ocultar_Concluido()


    Private _Exibe_Grade_Prod_Serv As Boolean

#End Region

#Region "Propriedades"

    Public Property Exibe_Grade_Prod_Serv As Boolean
        Get
            Return _Exibe_Grade_Prod_Serv
        End Get
        Set(value As Boolean)
            ' Notifies only on a real change, so setting True twice raises PropertyChanged once.
            If _Exibe_Grade_Prod_Serv <> value Then
                _Exibe_Grade_Prod_Serv = value
                Envia_Propriedade_Alterada("Exibe_Grade_Prod_Serv")
            End If
        End Set
    End Property

#End Region

#Region "Metodos"

    Public Sub Envia_Item_Selecionado(ByVal Validar_Checkout As Boolean, ByVal Localizado As Boolean)

        RaiseEvent Item_Selecionado(Validar_Checkout, Localizado)

    End Sub

    Public Sub Envia_Ocultar_Concluido()
        RaiseEvent Ocultar_Concluido()
    End Sub

    ''' <param name="Propriedade">Informar o nome , como string, da propriedade a ter o Set configurado</param>
    Public Sub Envia_Propriedade_Alterada(ByVal Propriedade As String)

        ' The sender is always this instance, and the name passed must match the property's exact
        ' name, or bound views will not refresh it.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Propriedade))

    End Sub


#End Region

End Class
