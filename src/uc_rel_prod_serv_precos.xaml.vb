' Code-behind for the price options control: the print check box turns the initial and final date
' pickers on or off together, and the parent screen is located lazily through the visual tree.
Imports System.Windows
Imports S9_Ambiente.Ambiente
Imports S9_Utilitarios_Dados.Utilitarios_Dados
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Recursos

Public Class UC_Rel_Prod_Serv_Precos

    Private _Tela_Pai As Tela_Rel_Prod_Serv
    Public Property Tela_Pai As Tela_Rel_Prod_Serv
        Get

            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Prod_Serv)(Me, Nothing)
            End If

            Return _Tela_Pai

        End Get
        Set(value As Tela_Rel_Prod_Serv)
            _Tela_Pai = value
        End Set
    End Property

    Private Sub chk_Imprimir_Click(sender As Object, e As RoutedEventArgs) Handles chk_Imprimir.Click

        ' IsChecked is a nullable Boolean, and an indeterminate value (Nothing) counts as False
        ' here, so both pickers are disabled in that state.
        If (chk_Imprimir.IsChecked) Then
            Prod_Serv_Dtp_Inicial.IsEnabled = True
            Prod_Serv_Dtp_Final.IsEnabled = True
        Else
            Prod_Serv_Dtp_Inicial.IsEnabled = False
            Prod_Serv_Dtp_Final.IsEnabled = False
        End If

    End Sub

End Class
