''' <summary>
''' General page of the exit settings screen: general options (the fiscal set on the fiscal
''' screens), customer, operation, display and personalisation pages.
''' </summary>
Public Class Tela_Saidas_Configuracoes_Geral

    Private Sub Tela_Saidas_Configuracoes_Geral_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Dim Fiscal = TypeOf JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Saidas_Configuracoes)(Me, Nothing) Is Tela_Saidas_Configuracoes_Principal_Fiscal

        Item_Grid_Submenu_Geral.Visibility = If(Fiscal, Visibility.Collapsed, Visibility.Visible)
        Item_Grid_Submenu_Geral_Fiscal.Visibility = If(Fiscal, Visibility.Visible, Visibility.Collapsed)

    End Sub

End Class
