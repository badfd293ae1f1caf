' Runs a settings panel: two help buttons each open their own popup, and the currency lookup
' starts a search through the parent screen's configuration controller. Tela_Pai supplies that
' controller and the screens, so it must be set before the lookup is clicked. Toggling
' Ocultar_Moeda either way clears the currency field's warning.
Imports JaltaRioControls
Imports S9_Classe_Dados

Public Class ProdServGeneralSettingsControl

#Region "Variáveis"

    Public Property Tela_Pai As S9_Telas.ProdServConfigScreen

#End Region

#Region "Ajuda"

    Private elp As Ajuda_Prox_Codigo_ProdServ

    Private Sub B_Ajuda_Prox_Codigo_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Prox_Codigo.MouseUp

        ' A popup is built only when none exists or the last one has closed, so clicks while it is
        ' open do nothing; the other help button follows the same rule.
        If Me.elp Is Nothing OrElse Me.elp.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechada Then

            Me.elp = New Ajuda_Prox_Codigo_ProdServ
            Me.elp.Mostrar(Me, Me.B_Ajuda_Prox_Codigo)

        End If

    End Sub

    Private elq As Ajuda_Campos_Padroes_ProdServ

    Private Sub B_Ajuda_Campos_Padroes_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Campos_Padroes.MouseUp

        If Me.elq Is Nothing OrElse Me.elq.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechada Then

            Me.elq = New Ajuda_Campos_Padroes_ProdServ
            Me.elq.Mostrar(Me, Me.B_Ajuda_Campos_Padroes)

        End If

    End Sub

#End Region

#Region "Moedas"

    Private Sub Moeda_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Moeda.Clicou_Lupa

        ' Passes the current currency text, the Ocultar_Moeda checkbox and the Moeda field itself,
        ' with a 150/50/150/50 margin.
        Tela_Pai.Controlador_Configuracao.Detalhe_Moeda.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Moedas - Busca", Ocultar_Moeda, Nothing, Me.Moeda.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New System.Windows.Thickness(150, 50, 150, 50), Me.Moeda, False, False, Nothing, Nothing, 0, True, True, True, "")

    End Sub

    Private Sub Ocultar_Moeda_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles Ocultar_Moeda.Unchecked, Ocultar_Moeda.Checked
        Me.Moeda.Mensagem_Atencao = ""
    End Sub

#End Region

End Class
