' Panel listing a branch's certificates, with buttons to add and delete them. Adding opens a
' certificate search panel inside the parent screen, and deleting hands the selected rows to the
' parent's controller. Tela_Pai must be set before either button is clicked.
Imports System.Windows
Imports S9_Classe_Dados
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Modulo_Animacoes
Imports JaltaRio_Funcoes

Public Class UC_Parametros_Filial_Certificados
    Public Tela_Pai As Tela_Parametros_Filial

    Private Sub B_Adicionar_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar.Click
        Tela_Pai.DChecker.Forcar_Carregar(False)

        Dim Usr_Control_Parametros As New UC_Parametros_Filial_Busca_Certificados
        Exibir_Tela(Usr_Control_Parametros, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    Private Sub B_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar.Click
        ' The selected rows are copied into a typed collection, so every selected item must be a
        ' Filiais_Certificados.
        Tela_Pai.Controlador.Controlador_Certificados.Remove_Certificados(Lista_Certificados.SelectedItems.ToObservableCollection(Of Filiais_Certificados)())
    End Sub
End Class
