' Turns clicks on four menu items into four parameterless events that a host can subscribe to, one
' per printing or email action. It also exposes a bindable print-button availability flag that
' raises PropertyChanged whenever it is set. The panel keeps no other state.
Imports System.ComponentModel
Imports System.Windows

Partial Public Class MaintenanceSidePanel
    Implements INotifyPropertyChanged


    ''' <summary>
    ''' Each event has no arguments, so a subscriber learns only which action was chosen, not the
    ''' sender or the routed event data.
    ''' </summary>
    Public Delegate Sub Clicou_Impressao_FaturaEventHandler()
    Public Event Clicou_Impressao_Fatura As Clicou_Impressao_FaturaEventHandler

    Public Delegate Sub Clicou_Impressao_CarneEventHandler()
    Public Event Clicou_Impressao_Carne As Clicou_Impressao_CarneEventHandler

    Public Delegate Sub Clicou_Impressao_Boleto_LaserEventHandler()
    Public Event Clicou_Impressao_Boleto_Laser As Clicou_Impressao_Boleto_LaserEventHandler

    Public Delegate Sub Clicou_Email_Boleto_LaserEventHandler()
    Public Event Clicou_Email_Boleto_Laser As Clicou_Email_Boleto_LaserEventHandler

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private _Disponibilidade_Botao_Impressao As Boolean
    Public Property Disponibilidade_Botao_Impressao As Boolean
        Get
            Return _Disponibilidade_Botao_Impressao
        End Get
        Set(ByVal value As Boolean)
            ' The notification fires on every assignment, even when the value is unchanged, and
            ' its name string must match the property exactly for bindings to refresh.
            _Disponibilidade_Botao_Impressao = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Disponibilidade_Botao_Impressao"))
        End Set
    End Property

    ''' <summary>
    ''' This handler omits the Click parameters, which Visual Basic's relaxed delegate conversion
    ''' allows; raising an event with no subscribers does nothing.
    ''' </summary>
    Private Sub Menu_Emite_Faturas_Clicou() Handles Menu_Emite_Faturas.Click
        RaiseEvent Clicou_Impressao_Fatura()
    End Sub

    Private Sub Menu_Emite_Carnes_Clicou() Handles Menu_Emite_Carnes.Click
        RaiseEvent Clicou_Impressao_Carne()
    End Sub

    Private Sub Menu_Emite_Boletos_Laser_Clicou() Handles Menu_Emite_Boletos_Laser.Click
        RaiseEvent Clicou_Impressao_Boleto_Laser()
    End Sub

    Private Sub Menu_Email_Boletos_Laser_Click(sender As Object, e As RoutedEventArgs) Handles Menu_Email_Boletos_Laser.Click
        RaiseEvent Clicou_Email_Boleto_Laser()
    End Sub


End Class
