' Shows a titled input (Valor_Porc) with OK and Cancel buttons. Each button hides the control
' through Ocultar_Tela and passes it a callback that moves focus to a control the caller chose.
' Only OK raises Confirmou with the entered value.
Imports System.ComponentModel
Imports S9_Funcoes.Modulo_Animacoes
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Funcoes.Animacoes
Imports EntityFramework.S9_EntityFramework
Imports EntityFramework.Modulos

Public Class UC_Calculo_Diferenciado
    Inherits UserControl
    Public Event Confirmou(ByVal Valor As Nullable(Of Decimal))
    Private _Foco_Confirmar As Control
    Private _Foco_Cancelar As Control
    Public Sub New(ByVal Titulo_Tela As String,
                   Optional ByVal Objeto_Foco_Ao_Confirmar As Control = Nothing,
                   Optional ByVal Objeto_Foco_Ao_Cancelar As Control = Nothing)
        ' This call is required by the designer.
        InitializeComponent()
        Titulo.Text = Titulo_Tela
        _Foco_Confirmar = Objeto_Foco_Ao_Confirmar
        _Foco_Cancelar = Objeto_Foco_Ao_Cancelar
        ' When no cancel target is given, Cancel focuses the confirm target too; if both are
        ' Nothing, neither button moves focus.
        If Objeto_Foco_Ao_Cancelar Is Nothing Then _Foco_Cancelar = _Foco_Confirmar
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub B_Cancela_Click(sender As Object, e As RoutedEventArgs) Handles B_Cancela.Click
        Ocultar_Tela(Me, 300, 0, True, Sub() If _Foco_Cancelar IsNot Nothing Then _Foco_Cancelar.Focus(), False, Nothing)
    End Sub

    Private Sub B_Ok_Click(sender As Object, e As RoutedEventArgs) Handles B_Ok.Click
        Ocultar_Tela(Me, 300, 0, True, Sub()
                                           If _Foco_Confirmar IsNot Nothing Then _Foco_Confirmar.Focus()
                                           ' Raised inside the callback after the focus call, so
                                           ' handlers run once focus has moved; the value may be
                                           ' Nothing.
                                           RaiseEvent Confirmou(Valor_Porc.Valor)
                                       End Sub, False, Nothing)
    End Sub
End Class
