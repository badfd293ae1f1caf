Imports System.Windows.Controls

Partial Public Class MinhaListaV2View
#Region "MinhaListaV2View"
    Inherits UserControl
#End Region

    ''' <summary>The card batch screen whose list this view shows (its my list, see Tela_Financeiro_Minha_Lista_Junta_Lote).</summary>
    Private ReadOnly Property Tela_Pai As Tela_Financeiro_Minha_Lista_Junta_Lote
        Get
            Return JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Financeiro_Minha_Lista_Junta_Lote)(Me, Nothing)
        End Get
    End Property

    ''' <summary>The slips chosen in the list go back among the found ones.</summary>
    Private Sub B_Apagar_Conta_Minha_Lista_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Apagar_Conta_Minha_Lista.Click
        Remover(DataGrid_Minha_Lista.SelectedItems)
    End Sub

    ''' <summary>Every slip of the list goes back among the found ones.</summary>
    Private Sub B_Apagar_Tudo_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Apagar_Tudo.Click
        Remover(DataGrid_Minha_Lista.Items)
    End Sub

    Private Sub Remover(Contas As System.Collections.IList)
        Dim Lista = Tela_Pai.Controlador
        Lista.Minha_Lista_Selecionados.Clear()
        For Each Conta In Contas.OfType(Of S9_Classe_Dados.IFinanceiro_Contas)().ToList()
            Lista.Minha_Lista_Selecionados.Add(Conta)
        Next
        Lista.Remover_Selecionardos_Minha_Lista()
    End Sub

    ''' <summary>The slips of the list join the lot (the screen's action).</summary>
    Private Sub B_Receber_Lista_Minha_Lista_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Receber_Lista_Minha_Lista.Click
        Tela_Pai.Clicou_Executar_Acao()
    End Sub

    ''' <summary>The search of the card slips.</summary>
    Private Sub B_Nova_Busca_Minha_Lista_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Nova_Busca_Minha_Lista.Click
        Tela_Pai.Clicou_Buscar()
    End Sub
End Class
