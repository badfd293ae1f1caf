Imports JaltaRioControls

''' <summary>
''' Summary page of the consignment settlement (Tela_Consignacao_Acerto): the operations the
''' settlement generates (sale, return and new consignment) and the settlement date, bound to the
''' settlement's controller. The magnifier of an operation field opens the search of that operation.
''' </summary>
Public Class SummaryScreen

    Private Sub Operacao_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Operacao_Busca.Clicou_Lupa, Operacao_Devolucao_Busca.Clicou_Lupa, Operacao_Consignacao_Busca.Clicou_Lupa

        Dim Tela = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of DockableScreen3)(Me, Nothing)
        If Tela Is Nothing OrElse DataContext Is Nothing Then Exit Sub

        Dim Campo = DirectCast(sender, JaltaRioTextBox)
        Dim Detalhe As Object
        Dim Proximo As UIElement
        If Campo Is Operacao_Busca Then
            Detalhe = DataContext.Detalhe_Operacao_Venda
            Proximo = Operacao_Devolucao_Busca
        ElseIf Campo Is Operacao_Devolucao_Busca Then
            Detalhe = DataContext.Detalhe_Operacao_Devolucao
            Proximo = Operacao_Consignacao_Busca
        Else
            Detalhe = DataContext.Detalhe_Operacao_Consignacao
            Proximo = Data_Acerto
        End If

        Detalhe.Selecionar(Tela.Tela_Raiz, Tela.Tela_em_Si, "Operações - Busca", Proximo, Nothing, Campo.Text)

    End Sub

End Class
