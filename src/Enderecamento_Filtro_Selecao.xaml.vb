' Moves keyboard focus once to the first focusable element after this control when the filter
' panel is first loaded.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class UC_ProdServ_Filtro_Selecao(Of Tipo_Controlador As {Class, S9_Classes.IClasse_Base_Filtro_Prod_Serv})
    Inherits UC_ProdServ_Filtro_Selecao

    Private _Container_Raiz As Grid
    Private _Container_Desabilitar As Grid
    Private _Retorno_Foco As Control

    Private Sub UC_ProdServ_Filtro_Selecao_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method is kept per instance, so a second Loaded on the
        ' same panel does not move focus again.
        Static Executou As Boolean = False

        If Executou = True Then
            Exit Sub
        End If

        Executou = True

        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

End Class
