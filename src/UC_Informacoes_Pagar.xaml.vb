' Code-behind for a control whose panels are cleared through the parent screen's controller and
' rebuilt on the Remontar button or F10, with Filial_Busca opening a search dialog.
Imports S9_Utilitarios_Dados
Imports S9_Classe_Dados
Imports System.Windows.Input
Imports JaltaRio_Funcoes

Partial Public Class UC_Informacoes_Pagar


    Public ReadOnly Property Tela_Pai As Tela_Informacoes
        Get
            ' The Static local is kept per instance, so the visual-tree search repeats only while
            ' it has returned Nothing.
            Static _telaPai As Tela_Informacoes = Nothing
            If _telaPai Is Nothing Then
                _telaPai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Informacoes)(Me, Nothing)
            End If
            Return _telaPai
        End Get
    End Property

#Region "ROTINAS DE DIVERSOS"
    Private Sub Button_Remontar_Click() Handles Button_Remontar.Click
        ' The values are zeroed before the panels are refreshed, so the refresh shows the cleared
        ' values.
        Tela_Pai.Controlador.Zerar_Valores_Quadros_Pagar()
        Atualizar_Quadros()
    End Sub

    Private Sub Atualizar_Quadros()

        Atualizar_Total_Geral()
        Atualizar_Totais_Situacoes()
        Atualizar_Pagas_Pagar()
    End Sub

    Private Sub UC_Informacoes_Pagar_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' WPF reports F10 as Key.System, so the key is read from SystemKey; marking it handled
        ' stops default processing.
        If e.SystemKey = Key.F10 Then
            e.Handled = True
            Button_Remontar.Focus()
            Button_Remontar_Click()
        End If

    End Sub

    Private Sub Filial_Busca_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Filial_Busca.Clicou_Lupa
        ' The field's current text is passed as the starting search term.
        Tela_Pai.Controlador.Detalhe_Filial_Pagar.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Filiais - Busca", Filial_Busca, Nothing, Filial_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New System.Windows.Thickness(), Nothing, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

#End Region

End Class
