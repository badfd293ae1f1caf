' Lets the user copy one minimum and one ideal stock value onto every selected branch row of the
' grid, then asks the parent screen's change checker to re-check. It also opens a help popup and
' switches the branch column's cell template when sorting changes. Tela_Pai must be set before
' use, since dialogs and change checking go through it.
Imports System.Windows
Imports System.Windows.Input

Public Class MinIdealStockControl

    Public Property Tela_Pai As Tela_ProdServ

    Private Sub B_Lancar_Click(sender As Object, e As RoutedEventArgs) Handles B_Lancar.Click

        ' With nothing selected, a dialog asks for branches and no row is changed.
        If Me.Lista_Estoque_Min_Ideal.SelectedItems.Count = 0 Then

            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Lançar", "Selecione as filiais desejadas.")

        Else

            For Each linha As S9_Classe_Dados.View_Prod_Serv_Estoque_Min_Ideal In Me.Lista_Estoque_Min_Ideal.SelectedItems

                linha.Estoque_Minimo = Me.Estoque_Minimo.Valor
                linha.Estoque_Ideal = Me.Estoque_Ideal.Valor

            Next

            ' Runs once, after all selected rows hold the new values.
            Tela_Pai.DChecker.Verifica_Controle_Alterado()

        End If

    End Sub

    ''' <summary>
    ''' Keeps the last help popup so a new one opens only after it closes.
    ''' </summary>
    Private emo As Ajuda_Estoque_Min_Ideal_ProdServ
    Private Sub B_Ajuda_Estoque_Min_Ideal_ProdServ_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Estoque_Min_Ideal_ProdServ.MouseUp

        If emo Is Nothing OrElse emo.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechada Then
            emo = New Ajuda_Estoque_Min_Ideal_ProdServ
            emo.Mostrar(Me, Me.B_Ajuda_Estoque_Min_Ideal_ProdServ)
        End If

    End Sub

    Private Sub DataGrid_Lista_Estoque_Min_Ideal_Alterou_Ordenacao(coluna As Object, e As JaltaRioControls.Alterou_OrdenacaoEventArgs) Handles Lista_Estoque_Min_Ideal.Alterou_Ordenacao

        If TypeOf e.Coluna Is JaltaRioControls.JaltaRioDataGridColuna_Template Then

            Dim coluna_template As JaltaRioControls.JaltaRioDataGridColuna_Template = CType(e.Coluna, JaltaRioControls.JaltaRioDataGridColuna_Template)

            ' Sorting by branch code uses the code-highlight template; any other sort key on a
            ' template column uses the name-highlight one.
            If e.SortMemberPath = "Codigo_Filial" Then

                coluna_template.CellTemplate = CType(FindResource("Template_Filial_Destaque_Codigo"), DataTemplate)

            Else

                coluna_template.CellTemplate = CType(FindResource("Template_Filial_Destaque_Nome"), DataTemplate)

            End If

        End If

    End Sub

End Class
