Imports S9_Classes
Imports S9_Funcoes

Partial Public Class UC_Passo_Pular_Passo

#Region "Inicializações"

    Protected Overrides Async Sub OnInitialized(e As EventArgs)
        MyBase.OnInitialized(e)

        ' Loads the collection steps after base initialization.
        Await Controlador_Pular_Passo.Preencher_Passos_Cobranca

    End Sub
#End Region

End Class
