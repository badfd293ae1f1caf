Imports S9_Classes
Imports S9_Funcoes

Partial Public Class UC_Passo_Pular_Passo

#Region "Inicializações"

    Protected Overrides Sub OnInitialized(e As EventArgs)
        MyBase.OnInitialized(e)

        ' Loads the collection steps once the control is placed in its parent screen.
        AddHandler Loaded, AddressOf Carregar_Passos_Ao_Carregar

    End Sub

    Private Async Sub Carregar_Passos_Ao_Carregar(sender As Object, e As System.Windows.RoutedEventArgs)
        RemoveHandler Loaded, AddressOf Carregar_Passos_Ao_Carregar
        Await Controlador_Pular_Passo.Preencher_Passos_Cobranca
    End Sub
#End Region

End Class
