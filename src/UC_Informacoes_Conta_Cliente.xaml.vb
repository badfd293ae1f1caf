' Panel of customer account information inside a Tela_Informacoes screen, which it finds by
' walking up the visual tree. On load, it presets the account controller's branch detail to the
' current branch. The search is re-run from the button or F10, on a worker thread, and any error
' is shown in a dialog.
Imports S9_Classes
Partial Public Class UC_Informacoes_Conta_Cliente
    Public ReadOnly Property Tela_Pai() As S9_Telas.Tela_Informacoes
        Get
            ' A Static local keeps its value per control instance, so the visual-tree walk runs
            ' once. If the walk returns Nothing, it is retried on the next access.
            Static _telaPai As S9_Telas.Tela_Informacoes = Nothing

            If _telaPai Is Nothing Then
                _telaPai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of S9_Telas.Tela_Informacoes)(Me, Nothing)
            End If

            Return _telaPai
        End Get
    End Property


    Public Sub New()
        InitializeComponent()

    End Sub

    Private Sub UC_Informacoes_Conta_Cliente_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' The cast assumes the controller is a Classe_Financeiro_Contas_v2. This runs on every
        ' Loaded event, so reloading resets the value.
        CType(Tela_Pai.Controlador.Controlador_Conta_Caderno, Classe_Financeiro_Contas_v2).Detalhe_Filial.Valor_Salvar = S9_Ambiente.Ambiente.Filial_Atual.Instancia.Ordem
    End Sub

    Private Sub Button_Remontar_Click() Handles Button_Remontar.Click
        Remontar_Pesquisa()
    End Sub

    ''' <summary>
    ''' Async Sub is fire-and-forget, so the Try below is the only place search errors are caught.
    ''' </summary>
    Private Async Sub Remontar_Pesquisa()

        ' The kind of accounts chosen (all, not received, to receive) is read before the search leaves the screen's thread.
        Dim Tipo_Contas As Integer = Conta_Cliente_Tipo_Contas.SelectedIndex
        ' Taken on the UI thread so the worker lambda never reads the visual tree.
        Dim Controlador = Tela_Pai.Controlador
        Try
            Await Task.Run(Sub() Controlador.Pesquisar_Conta_Caderno(Tipo_Contas))
        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Foco_Acessibilidade:=Button_Remontar)
        End Try

    End Sub

    Private Sub UC_Informacoes_Conta_Cliente_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.SystemKey = System.Windows.Input.Key.F10 Then
            ' Marking the key handled stops WPF's default F10 handling, so the search runs without
            ' menu activation.
            e.Handled = True
            Button_Remontar.Focus()
            Button_Remontar_Click()
        End If
    End Sub

    Private Sub Filial_Busca_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Filial_Busca.Clicou_Lupa
        ' Opens the branch search seeded with whatever the user typed in Filial_Busca; it relies
        ' on the same controller cast as Loaded.
        CType(Tela_Pai.Controlador.Controlador_Conta_Caderno, Classe_Financeiro_Contas_v2).Detalhe_Filial.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Filiais - Busca", Filial_Busca, Nothing, Filial_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub
End Class
