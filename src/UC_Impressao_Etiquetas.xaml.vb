' Code-behind for a WPF control that edits label print settings. Four help buttons each open their
' own popup. The add, edit and remove buttons for label text lines all work through
' Tela_Pai.Controlador_Layout.Controlador_Linhas_Etiqueta, so Tela_Pai must be set before any of
' them is clicked. Add and edit each build a fresh PrintFontsScreen on that same line controller,
' show it through Exibir_Tela, and put focus back on the add button when it closes.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Public Class LabelPrintSettingsControl
    Dim _Tela_Pai As PrintLayoutScreen
    ''' <summary>
    ''' Holds the most recent fonts screen; each add or edit click replaces it with a new instance.
    ''' </summary>
    Dim _Tela_Texto_Fontes As PrintFontsScreen
    Public Property Tela_Pai() As PrintLayoutScreen
        Get
            Return _Tela_Pai
        End Get
        Set(ByVal value As PrintLayoutScreen)
            _Tela_Pai = value
        End Set
    End Property

    Private Sub B_Ajuda_Colunas_Click(sender As Object, e As RoutedEventArgs) Handles B_Ajuda_Colunas.Click
        ' A Static local keeps the popup across clicks. A new popup is made only when none exists
        ' yet or the previous one reports Fechando_Pelo_Usuario; in any other state the click is
        ' ignored.
        Static _Ajuda_Popup_Colunas As Ajuda_Configuracao_Colunas
        If _Ajuda_Popup_Colunas Is Nothing OrElse _Ajuda_Popup_Colunas.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechando_Pelo_Usuario Then
            _Ajuda_Popup_Colunas = New Ajuda_Configuracao_Colunas
            _Ajuda_Popup_Colunas.Mostrar(Me, B_Ajuda_Colunas, Nothing)
        Else
            Exit Sub
        End If
    End Sub

    Private Sub B_Ajuda_Texto_Fontes_Click(sender As Object, e As RoutedEventArgs) Handles B_Ajuda_Texto_Fontes.Click
        ' Same reuse rule as the column help popup, kept in its own Static variable.
        Static _Ajuda_Popup_Texto_Fontes As HelpPopupTextoFontes
        If _Ajuda_Popup_Texto_Fontes Is Nothing OrElse _Ajuda_Popup_Texto_Fontes.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechando_Pelo_Usuario Then
            _Ajuda_Popup_Texto_Fontes = New HelpPopupTextoFontes
            _Ajuda_Popup_Texto_Fontes.Mostrar(Me, B_Ajuda_Texto_Fontes, Nothing)
        Else
            Exit Sub
        End If
    End Sub

    Private Sub B_Ajuda_Etiquetas_Margens_Click(sender As Object, e As RoutedEventArgs) Handles B_Ajuda_Etiquetas_Margens.Click
        ' Same reuse rule, with a separate Static popup for the margins help.
        Static _Ajuda_Popup_Etiquetas_Margens As Ajuda_Configuracao_Etiquetas_Margens
        If _Ajuda_Popup_Etiquetas_Margens Is Nothing OrElse _Ajuda_Popup_Etiquetas_Margens.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechando_Pelo_Usuario Then
            _Ajuda_Popup_Etiquetas_Margens = New Ajuda_Configuracao_Etiquetas_Margens
            _Ajuda_Popup_Etiquetas_Margens.Mostrar(Me, B_Ajuda_Etiquetas_Margens, Nothing)
        Else
            Exit Sub
        End If
    End Sub

    Private Sub B_Ajuda_Etiqueta_Tamanho_Click(sender As Object, e As RoutedEventArgs) Handles B_Ajuda_Etiqueta_Tamanho.Click
        ' Same reuse rule, with a separate Static popup for the size help.
        Static _Ajuda_Popup_Etiqueta_Tamanho As Ajuda_Configuracao_Tamanho
        If _Ajuda_Popup_Etiqueta_Tamanho Is Nothing OrElse _Ajuda_Popup_Etiqueta_Tamanho.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechando_Pelo_Usuario Then
            _Ajuda_Popup_Etiqueta_Tamanho = New Ajuda_Configuracao_Tamanho
            _Ajuda_Popup_Etiqueta_Tamanho.Mostrar(Me, B_Ajuda_Etiqueta_Tamanho, Nothing)
        Else
            Exit Sub
        End If
    End Sub


#Region "Linhas de Texto das Etiquetas"
    Private Sub Botao_Adicionar_Linha_Texto_Click(sender As Object, e As Windows.RoutedEventArgs) Handles Botao_Adicionar_Linha_Texto.Click
        ' The screen gets the parent's own line controller, so its changes go into the parent
        ' layout.
        _Tela_Texto_Fontes = New PrintFontsScreen(Tela_Pai.Controlador_Layout.Controlador_Linhas_Etiqueta)
        _Tela_Texto_Fontes.Tela_Pai = Tela_Pai

        ' Nova_Linha is called on that shared controller after the screen is built and before it
        ' is shown.
        Tela_Pai.Controlador_Layout.Controlador_Linhas_Etiqueta.Nova_Linha()

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_Tela_Texto_Fontes, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
        ' The handler is attached to the new instance only, so handlers do not pile up on one
        ' screen across clicks.
        AddHandler _Tela_Texto_Fontes.Fechou_Tela, Sub() Botao_Adicionar_Linha_Texto.Focus()
    End Sub

    Private Sub Botao_Editar_Linha_Texto_Click(sender As Object, e As Windows.RoutedEventArgs) Handles Botao_Editar_Linha_Texto.Click
        Dim _Linha_Texto As Object

        ' With no selection, a medium modal dialog is shown and the handler stops before touching
        ' the controller.
        If Texto_Fonte.SelectedItem Is Nothing Then
            Dim _CallBack As S9_Funcoes.Dialogo.CallBack_Opcional = Nothing
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Atenção", "Selecione um registro antes de continuar. Favor Corrigir", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Botao_Editar_Linha_Texto, _CallBack, "", TextAlignment.Center, False, True, False)
            Exit Sub
        Else
            _Linha_Texto = Texto_Fonte.SelectedItem
        End If

        ' The controller is given a predicate on Ordem, so the selected line is matched by its
        ' Ordem value, not by reference. The CType throws if SelectedItem is not a
        ' Layout_Impressao_Linhas_Etiqueta.
        Tela_Pai.Controlador_Layout.Controlador_Linhas_Etiqueta.Acha1(Function(f) f.Ordem = CType(Me.Texto_Fonte.SelectedItem, S9_Classe_Dados.Layout_Impressao_Linhas_Etiqueta).Ordem, Nothing, True)

        _Tela_Texto_Fontes = New PrintFontsScreen(Tela_Pai.Controlador_Layout.Controlador_Linhas_Etiqueta)
        _Tela_Texto_Fontes.Tela_Pai = Tela_Pai

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_Tela_Texto_Fontes, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
        ' After an edit, focus also returns to the add button.
        AddHandler _Tela_Texto_Fontes.Fechou_Tela, Sub() Botao_Adicionar_Linha_Texto.Focus()
    End Sub

    Private Sub Botao_Remover_Linha_Texto_Click(sender As Object, e As Windows.RoutedEventArgs) Handles Botao_Remover_Linha_Texto.Click
        ' The same no-selection guard applies before removing.
        If Texto_Fonte.SelectedItem Is Nothing Then
            Dim _CallBack As S9_Funcoes.Dialogo.CallBack_Opcional = Nothing
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Atenção", "Selecione um registro antes de continuar. Favor Corrigir", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Botao_Editar_Linha_Texto, _CallBack, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' The selected line is passed straight to Remover_Item with no confirmation step.
        Tela_Pai.Controlador_Layout.Controlador_Linhas_Etiqueta.Remover_Item(CType(Texto_Fonte.SelectedItem, S9_Classe_Dados.Layout_Impressao_Linhas_Etiqueta))
    End Sub
#End Region

End Class
