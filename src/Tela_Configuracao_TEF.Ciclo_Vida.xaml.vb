' Loads the TEF configuration screen. A circular wait animation covers the screen while the
' configuration object is built off the UI thread. The object is then bound as the DataContext,
' after which change tracking and keyboard focus are set up.
Imports S9_Funcoes

Partial Public Class Tela_Configuracao_TEF

#Region "Métodos Void"

#Region "Iniciar / Carregar"

    Private Async Sub Modelo_Tela_Loaded()
        Dim anim_espera_circular As New S9_Funcoes.Espera_Circular
        Await S9_Funcoes.Modulo_Animacoes.Exibir_TelaAsync(anim_espera_circular, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, True, Nothing)

        ' CreateConfiguration runs on a thread-pool thread so the wait animation keeps playing.
        ' The await resumes on the UI thread before the result is bound.
        Me._Controlador = Await System.Threading.Tasks.Task.Run(Of S9_Classes.Classe_Configuracoes_TEF)(AddressOf CreateConfiguration)

        Me.DataContext = Me._Controlador

        Await S9_Funcoes.Modulo_Animacoes.Ocultar_TelaAsync(anim_espera_circular, 300, 0, True, False, Nothing)

        ' Dirty tracking starts only after the bound values are in place and the overlay is gone.
        Me._DirtyChecker.Container = Me.Tela_Em_Si
        Me._DirtyChecker.Start()

        Call Me.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))
    End Sub

#End Region

#End Region

End Class
