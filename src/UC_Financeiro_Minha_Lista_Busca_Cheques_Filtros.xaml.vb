' WPF filter bar for the cheque search screen. It finds its host
' Tela_Financeiro_Minha_Lista_Busca_Cheques by walking up the visual tree, then sends search
' requests from the button and the Enter key to that screen's Pesquisar. Closing a date submenu
' refreshes its pair of date fields.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input

Public Class ChequeFiltersControl : Implements INotifyPropertyChanged

#Region " PROPERTY CHANGED "

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region

    Private Tela_Pai_private As Tela_Financeiro_Minha_Lista_Busca_Cheques
    Public ReadOnly Property Tela_Pai() As Tela_Financeiro_Minha_Lista_Busca_Cheques
        Get
            ' The lookup is lazy and cached: the visual tree is searched only while no parent has
            ' been found, so a failed lookup is tried again on the next access.
            If Tela_Pai_private Is Nothing Then
                Tela_Pai_private = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Financeiro_Minha_Lista_Busca_Cheques)(Me, Nothing)
            End If
            Return Tela_Pai_private
        End Get
    End Property

#Region " BUSCA "

    Private Sub B_Busca_Click(sender As Object, e As RoutedEventArgs) Handles B_Busca.Click
        Tela_Pai.Pesquisar()
    End Sub

    Private Sub TextBox_Leitura_Cheques_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBox_Leitura_Cheques.KeyDown
        If e.Key = Key.Enter Then
            Tela_Pai.Pesquisar()
        End If
    End Sub

#End Region

#Region " RANGES "

    Private Sub M_Data_Emissao_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Data_Emissao.SubmenuClosed
        Data_Inicio.Atualiza_Data()
        Data_Fim.Atualiza_Data()
    End Sub

    Private Sub M_Data_Venc_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Data_Venc.SubmenuClosed
        Data_Venc_Inicio.Atualiza_Data()
        Data_Venc_Fim.Atualiza_Data()
    End Sub

#End Region

    Private Sub UC_Financeiro_Minha_Lista_Busca_Cheques_Filtros_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Raised on Loaded because the visual tree is attached by then, so bindings on Tela_Pai
        ' re-read it and can now find the parent.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Tela_Pai"))
    End Sub
 
End Class
