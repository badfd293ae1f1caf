' Turns a purchase quotation into orders, but only when the Corporate flag is on. The click clears
' the quotation controller's sequence-description list and starts an async routine. That routine
' shows a wait indicator, hooks up the order screen's progress event and awaits the controller's
' order generation. It then shows the generated-orders message and copies the order screen's
' sequence descriptions into the quotation controller's list.
Imports S9_Funcoes.Animacoes
Imports S9_Utilitarios_Dados
Imports S9_Funcoes
Imports S9_Classe_Dados
Imports S9_Ambiente

Public Class UC_Cotacao_Compra_Gerar_Pedido
    Private Sub Button_Gerar_Pedido_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Button_Gerar_Pedido.Click
        ' Without Corporate the user only sees a notice, and nothing is cleared or generated.
        If Ambiente.Seguranca.Habilita_Corporate = False Then
            Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Atenção", "Essa função é exclusiva das versões Corporate.",
                           Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Nothing, "",
                           System.Windows.TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' Cleared first so that the list ends up holding only the descriptions from this run.
        Tela_Pai.Controlador_Cotacao.Lista_Descricao_Sequencia.Clear()

        ' This is an Async Sub, so the click handler returns without waiting for generation to
        ' finish.
        Gera_Pedido_Async()

    End Sub

    Private Async Sub Gera_Pedido_Async()

        Await Espera_Circular(Tela_Pai, "gerando pedidos")

        ' Progress restarts at 1 for each generation.
        Tela_Pai.Tela_Modulo.Tela_Pedido.Controlador_Pedido.Contador_Progresso = 1
        Tela_Pai.Tela_Modulo.Tela_Pedido.Bloqueio_Monitora_Progresso = True

        ' The same delegate instance is kept so that RemoveHandler detaches exactly the handler
        ' that was attached.
        Dim progresso As New Produto.progresso(AddressOf Tela_Pai.Tela_Modulo.Tela_Pedido.EventoProgresso)
        AddHandler Tela_Pai.Tela_Modulo.Tela_Pedido.Evento_Progresso, progresso

        Dim Result1 = Await Tela_Pai.Controlador_Cotacao.Gera_Pedido(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si)

        RemoveHandler Tela_Pai.Tela_Modulo.Tela_Pedido.Evento_Progresso, progresso

        ' Both outcomes show the same message and copy the same descriptions.
        If Result1 = True Then

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Gerar Pedidos", Tela_Pai.Tela_Modulo.Tela_Pedido.Pedidos_Gerados)

            For Each item In Tela_Pai.Tela_Modulo.Tela_Pedido.Lista_Descricao_Sequencia
                Tela_Pai.Controlador_Cotacao.Lista_Descricao_Sequencia.Add(item)
            Next


            Remover_Espera_Pai()
            Exit Sub

        Else
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Gerar Pedidos", Tela_Pai.Tela_Modulo.Tela_Pedido.Pedidos_Gerados)

            For Each item In Tela_Pai.Tela_Modulo.Tela_Pedido.Lista_Descricao_Sequencia
                Tela_Pai.Controlador_Cotacao.Lista_Descricao_Sequencia.Add(item)
            Next


            Remover_Espera_Pai()
            Exit Sub

        End If

        Remover_Espera_Pai()

        Tela_Pai.Controlador_Cotacao.Lista_Descricao_Sequencia.Clear()

    End Sub

End Class
