' Answers the magnifier click on Busca_Credito by opening the level-3 chart of accounts search. It
' finds the enclosing CreditSettingsScreen in the visual tree, then hands that screen's root grid
' and configuration controller to the search.
Imports JaltaRioControls

Public Class CompanyClientCreditGeneralControl

    Private ReadOnly Property Tela_Pai As CreditSettingsScreen
        Get
            ' Static makes the found screen persist per instance, so the tree walk runs only until
            ' a screen is found; a Nothing result is retried on the next access.
            Static tela As CreditSettingsScreen
            If tela Is Nothing Then
                tela = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of CreditSettingsScreen)(Me, Nothing)
            End If
            Return tela
        End Get
    End Property

    Private ReadOnly Property Tela_Raiz_Pai As System.Windows.Controls.Grid
        Get
            ' Needs a CreditSettingsScreen ancestor, since Tela_Pai is Nothing without one.
            Return Tela_Pai.Grid_Raiz
        End Get
    End Property

    Private Sub Busca_Credito_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Credito.Clicou_Lupa
        ' Busca_Credito's current text seeds the search.
        Tela_Pai.Controlador_Configuracao.Detalhe_Plano_Contas3_Credito.Selecionar(Tela_Raiz_Pai, Tela_Pai.Tela_Em_Si, "Planos de Contas Nível 3 - Busca", Busca_Credito, Nothing, Busca_Credito.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Busca_Credito, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
    End Sub

End Class
