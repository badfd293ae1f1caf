' Code-behind for a WPF user control that holds extra filter fields for a report screen and reacts
' to their events. It finds its hosting Tela_Rel_Cli_For_Normal once and caches it. Through that
' screen's Controlador it opens branch searches for three lookup fields. Other handlers show a
' help popup next to its button and clear validation messages on date pickers when their inputs
' change. The lookup handlers read Tela_Pai, so the control must already sit under a
' Tela_Rel_Cli_For_Normal, or have one assigned through the setter, before a search icon is
' clicked.
Imports S9_Recursos.Imagens
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classe_Dados

Public Class UC_Rel_Cli_For_Avancado
    ''' <summary>
    ''' Backing cache for Tela_Pai, so the search for the hosting screen runs only until it yields a
    ''' value.
    ''' </summary>
    Private _Tela_Pai As Tela_Rel_Cli_For_Normal
    Property Tela_Pai As Tela_Rel_Cli_For_Normal
        Get
            ' The lookup starts from this control and is retried on every read while the cached
            ' value is still Nothing. Once a screen is found, later reads return it directly.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Cli_For_Normal)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
        Set(value As Tela_Rel_Cli_For_Normal)
            ' Assigning a screen here skips the search entirely, and that value is kept for all
            ' later reads.
            _Tela_Pai = value
        End Set
    End Property

    Private Sub B_Ajuda_Compram_Vendem_MouseUp(sender As Object, e As MouseEventArgs) Handles B_Ajuda_Compram_Vendem.MouseUp
        ' A Static local lives across clicks, so this handler remembers the popup it last created.
        Static t As Ajuda_Compram_Vendem
        ' A new popup is built only when none exists yet or the last one is closing. Clicking
        ' again while it is open therefore does not stack a second copy.
        If t Is Nothing OrElse t.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechando Then
            t = New Ajuda_Compram_Vendem
            ' The popup is shown from this control and anchored to the help button that was
            ' clicked.
            t.Mostrar(Me, B_Ajuda_Compram_Vendem, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' This handler is wired to both Checked and Unchecked, so any toggle of the checkbox runs it.
    ''' </summary>
    Private Sub Somente_Clientes_Nao_Compram_Vendem_Click(sender As Object, e As RoutedEventArgs) Handles Somente_Clientes_Nao_Compram_Vendem.Checked, Somente_Clientes_Nao_Compram_Vendem.Unchecked
        ' Toggling the checkbox clears both the error and the attention message on dtp_Copra, so a
        ' warning shown before the toggle does not stay on screen.
        dtp_Copra.Mensagem_Erro = ""
        dtp_Copra.Mensagem_Atencao = ""
    End Sub

    ''' <summary>
    ''' Resets the selection held in Detalhe_Filial_Clientes_Que_Compram: the display text becomes
    ''' empty and both numeric values become zero.
    ''' </summary>
    Private Sub Zera_Detalhe_Cliente_Que_Compram()
        Tela_Pai.Controlador.Detalhe_Filial_Clientes_Que_Compram.Valor_Detalhe = ""
        Tela_Pai.Controlador.Detalhe_Filial_Clientes_Que_Compram.Valor_Salvar = 0
        Tela_Pai.Controlador.Detalhe_Filial_Clientes_Que_Compram.Valor_Chave = 0
    End Sub

    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Filial.Clicou_Lupa
        ' Opens the branch search through the parent's Controlador. It passes the parent's root
        ' and own screens, the window title, the checkbox, the current text of Text_Filial as the
        ' starting value, and Text_Filial itself as a target. The Thickness gives margins of 200
        ' on the left and right and 70 on the top and bottom.
        Tela_Pai.Controlador.Detalhe_Filial_Cliente.Selecionar(Tela_Pai.Tela_Raiz,
                                                               Tela_Pai.Tela_Em_Si,
                                                               "Filiais - Busca",
                                                               Somente_Clientes_Nao_Compram_Vendem,
                                                               Nothing,
                                                               Text_Filial.Text,
                                                               Nothing,
                                                               Nothing,
                                                               Nothing,
                                                               "",
                                                               Nothing,
                                                               Nothing,
                                                               New Thickness(200, 70, 200, 70),
                                                               Text_Filial,
                                                               False,
                                                               False,
                                                               Nothing,
                                                               Nothing,
                                                               0,
                                                               True,
                                                               True,
                                                               True,
                                                               "")
    End Sub

    ''' <summary>
    ''' A single handler serves both date pickers, so a change in either one runs both checks below.
    ''' </summary>
    Private Sub dtp_Ate_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles dtp_De.Data_Selecionada_Changed, dtp_Ate.Data_Selecionada_Changed
        ' A picker's messages are cleared only when it currently shows an error. Its attention
        ' message is cleared together with that error and is left alone otherwise.
        If Not String.IsNullOrEmpty(dtp_De.Mensagem_Erro) Then
            dtp_De.Mensagem_Erro = ""
            dtp_De.Mensagem_Atencao = ""
        End If

        ' The same check is repeated for the end-date picker, independently of the start-date
        ' result above.
        If Not String.IsNullOrEmpty(dtp_Ate.Mensagem_Erro) Then
            dtp_Ate.Mensagem_Erro = ""
            dtp_Ate.Mensagem_Atencao = ""
        End If
    End Sub

    Private Sub Filial_Clientes_Compram_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Filial_Clientes_Compram.Clicou_Lupa
        ' Uses the Detalhe_Filial_Clientes_Que_Compram selector with the same argument list as the
        ' Text_Filial search, including Text_Filial's text and control.
        Tela_Pai.Controlador.Detalhe_Filial_Clientes_Que_Compram.Selecionar(Tela_Pai.Tela_Raiz,
                                                                             Tela_Pai.Tela_Em_Si,
                                                                             "Filiais - Busca",
                                                                             Somente_Clientes_Nao_Compram_Vendem,
                                                                             Nothing,
                                                                             Text_Filial.Text,
                                                                             Nothing, Nothing,
                                                                             Nothing,
                                                                             "",
                                                                             Nothing,
                                                                             Nothing,
                                                                             New Thickness(200, 70, 200, 70),
                                                                             Text_Filial,
                                                                             False,
                                                                             False,
                                                                             Nothing,
                                                                             Nothing,
                                                                             0,
                                                                             True,
                                                                             True,
                                                                             True,
                                                                             "")
    End Sub

    Private Sub Filial_Registros_Nao_Compram_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Filial_Registros_Nao_Compram.Clicou_Lupa
        ' Uses the Detalhe_Filial_Filtro_Que_Nao_Compram selector. Unlike the two searches above,
        ' it passes Filial_Registros_Nao_Compram's own text and that control as the target.
        Tela_Pai.Controlador.Detalhe_Filial_Filtro_Que_Nao_Compram.Selecionar(Tela_Pai.Tela_Raiz,
                                                                             Tela_Pai.Tela_Em_Si,
                                                                             "Filiais - Busca",
                                                                             Somente_Clientes_Nao_Compram_Vendem,
                                                                             Nothing,
                                                                             Filial_Registros_Nao_Compram.Text,
                                                                             Nothing, Nothing,
                                                                             Nothing,
                                                                             "",
                                                                             Nothing,
                                                                             Nothing,
                                                                             New Thickness(200, 70, 200, 70),
                                                                             Filial_Registros_Nao_Compram,
                                                                             False,
                                                                             False,
                                                                             Nothing,
                                                                             Nothing,
                                                                             0,
                                                                             True,
                                                                             True,
                                                                             True,
                                                                             "")
    End Sub
End Class
