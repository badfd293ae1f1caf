' Tracks edits inside Tela_Em_Si with a DirtyChecker and enables B_Confirmar only while the
' checker reports changes. Confirming raises Confirmou, then runs the back-button handler, so
' listeners act before Ocultar_Tela is called.
Imports S9_DirtyChecker
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Telas.Controles_Busca
Public Class UC_ProdServ_Calculo_Preco_Venda_Sebrae


    Private WithEvents _DChecker As DirtyChecker

#Region "Código não alterado de proposito"
    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        Ocultar_Tela(Me)
    End Sub
#End Region

    Private Sub B_Calcular_Click() Handles B_Confirmar.Click

        RaiseEvent Confirmou()

        B_Voltar_Click()

    End Sub

    Private bLoadedFirstTime As Boolean

    Private Sub UC_ProdServ_Calculo_Preco_Venda_Sebrae_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire more than once, and the flag stops a second checker from being created
        ' and started.
        If bLoadedFirstTime Then Exit Sub
        bLoadedFirstTime = True

        _DChecker = New DirtyChecker
        _DChecker.Container = Tela_Em_Si
        _DChecker.Start()
    End Sub

    Private Sub _DChecker_DirtyChanged(sender As System.Windows.DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Confirmar.IsEnabled = e.Dirty
    End Sub

    Public Event Confirmou()

End Class
