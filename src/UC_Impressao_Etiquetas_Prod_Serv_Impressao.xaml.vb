' A user control for label printing settings that opens four help popups, saves the print
' configuration and reloads it when the label layout selection changes. All real work goes to the
' parent screen's Controlador through Tela_Pai, which must be set before any handler runs. Each
' help popup is kept in its own field, so clicking again while one is open does not open a second
' one.
Imports System.Windows.Input

Public Class UC_Impressao_Etiquetas_Prod_Serv_Impressao

    ''' <summary>
    ''' The Gravar and layout handlers use this without a null check, so the parent screen must
    ''' assign it first.
    ''' </summary>
    Property Tela_Pai As Tela_Impressao_Etiquetas_Prod_Serv

    Dim ajd As Ajuda_Etiquetas_Branco
    Private Sub B_Ajuda_Etiqueta_Branco_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Etiqueta_Branco.MouseUp

        ' A new popup is created only when none exists yet or the last one reports Fechado. The
        ' other three help buttons follow the same pattern.
        If ajd Is Nothing OrElse ajd.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            ajd = New Ajuda_Etiquetas_Branco
            ajd.Mostrar(Me, B_Ajuda_Etiqueta_Branco)
        End If

    End Sub

    Dim ajdt As Ajuda_Etiquetas_Tabela_Precos
    Private Sub B_Ajuda_Tabela_Preco_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Tabela_Preco.MouseUp

        If ajdt Is Nothing OrElse ajdt.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            ajdt = New Ajuda_Etiquetas_Tabela_Precos
            ajdt.Mostrar(Me, B_Ajuda_Tabela_Preco)
        End If

    End Sub

    Private AjdCb As Ajuda_Codigo_Barras_Etiquetas
    Private Sub B_Ajuda_Codigo_Barras_Etiquetas_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Codigo_Barras_Etiquetas.MouseUp

        If AjdCb Is Nothing OrElse AjdCb.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            AjdCb = New Ajuda_Codigo_Barras_Etiquetas
            AjdCb.Mostrar(Me, B_Ajuda_Codigo_Barras_Etiquetas)
        End If

    End Sub

    Dim AjdEtqPad As Ajuda_Etiqueta_Padrao
    Private Sub B_Ajuda_Etiqueta_Padrao_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Etiqueta_Padrao.MouseUp

        If AjdEtqPad Is Nothing OrElse AjdEtqPad.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            AjdEtqPad = New Ajuda_Etiqueta_Padrao
            AjdEtqPad.Mostrar(Me, B_Ajuda_Etiqueta_Padrao)
        End If

    End Sub


    Private Sub B_Gravar_Click(sender As Object, e As Windows.RoutedEventArgs) Handles B_Gravar.Click

        Try
            ' If saving throws, the message is shown in a medium modal dialog anchored to B_Gravar
            ' instead of propagating.
            Me.Tela_Pai.Controlador.Gravar_Configuracoes_Impressoes()
        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Atenção", ex.Message, tamanho:=S9_Funcoes.Tamanhos_Dialogo_Modal.Media, referencia:=B_Gravar)
        End Try
        
    End Sub

    Private Sub Layout_Etiqueta_SelectionChanged() Handles Layout_Etiqueta.SelectionChanged

        ' With no selected model there is nothing to load, so the selection change is ignored.
        If Me.Tela_Pai.Controlador.Modelo_Selecionado Is Nothing Then

            Exit Sub

        End If

        Me.Carregar_Configuracoes_Etiqueta()


    End Sub

    ''' <summary>
    ''' Exibi configuracao atual
    ''' </summary>
    Private Sub Carregar_Configuracoes_Etiqueta()

        Tela_Pai.Controlador.Carregar_Configuracoes_Impressoes()

    End Sub

End Class
