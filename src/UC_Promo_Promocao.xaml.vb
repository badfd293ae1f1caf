' Code-behind for a promotion panel that hands work to the enclosing
' Tela_ProdServ_Lancar_Promocao. The refresh button asks that screen to recalculate promotions.
' Editing either date field clears its warning and error text. Deleting rows is a two-step flow:
' the button click opens a confirmation dialog held in a WithEvents field, and that dialog's
' completion handler passes the selected Produtos_Promo rows to the screen's Controlador.
Imports S9_Classes.Classe_ProdServ_Lancar_Promocoes
Imports System.Windows
Imports System.Windows.Controls
Imports system.windows.input
Imports S9_Classes

Public Class UC_Promo_Promocao

    ''' <summary>
    ''' WithEvents wires Dialogo_Concluido to the handler below. Each delete click assigns a new
    ''' dialog here, which unhooks the previous one.
    ''' </summary>
    Private WithEvents _Dlg_Apagar_Produto As S9_Funcoes.Dialogo

#Region "Auxiliares"
    Private ReadOnly Property Tela_Pai As Tela_ProdServ_Lancar_Promocao
        Get
            ' Static caches the parent across calls, so the visual-tree search stops once a parent
            ' is found.
            Static Pai As Tela_ProdServ_Lancar_Promocao
            If Pai Is Nothing Then Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_ProdServ_Lancar_Promocao)(Me, Nothing)
            Return Pai
        End Get
    End Property

#End Region

    Private Sub B_Atualizar_Prod_Click(sender As Object, e As RoutedEventArgs) Handles B_Atualizar_Prod.Click
        Tela_Pai.Calcular_Promocoes()
    End Sub

    ''' <summary>
    ''' A change to either date clears both warnings. The Nothing checks cover the event firing
    ''' before the other field has been assigned.
    ''' </summary>
    Private Sub Data_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs) Handles Data_Final.TextChanged, Data_Inicial.TextChanged
        If Data_Final IsNot Nothing Then Data_Final.Mensagem_Atencao = ""
        If Data_Inicial IsNot Nothing Then Data_Inicial.Mensagem_Atencao = ""

    End Sub

    ''' <summary>
    ''' Runs on the same event as the shared handler but clears only this field's error text.
    ''' </summary>
    Private Sub Data_Final_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs) Handles Data_Final.TextChanged
        If Data_Final IsNot Nothing Then Data_Final.Mensagem_Erro = ""
    End Sub

    Private Sub Data_Inicial_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs) Handles Data_Inicial.TextChanged
        If Data_Inicial IsNot Nothing Then Data_Inicial.Mensagem_Erro = ""
    End Sub

#Region "Apagar Produto"
    Private Sub B_Apagar_Produto_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Produto.Click


        ' By default the delete button itself is passed as the dialog's Despachante argument.
        Dim Despachante As Object = B_Apagar_Produto

        ' With no selection, a notice dialog held in a local variable is shown, so no removal
        ' handler is attached.
        If Me.Grid_Produtos.SelectedItems.Count = 0 Then

            Dim Dialogo As S9_Funcoes.Dialogo
            Dialogo = New S9_Funcoes.Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Atenção", "Selecione ao menos um produto ou serviço para remover.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, Nothing, Despachante, False, "", True, False)
            Exit Sub
        End If

        ' Example: with 3 rows and all 3 selected, or with a single row, the refresh button is
        ' passed instead. With 3 rows and 1 selected, the delete button stays.
        If Grid_Produtos.Items.Count = 1 OrElse Grid_Produtos.Items.Count = Grid_Produtos.SelectedItems.Count Then Despachante = B_Atualizar_Prod

        _Dlg_Apagar_Produto = New S9_Funcoes.Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si,
                                                     "Atenção", "Deseja realmente remover a(s) linha(s) selecionada(s) ?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, Nothing, Despachante, False, "", True, False)

    End Sub

    Private Sub _Dlg_Apagar_Permitidas_Dialogo_Concluido(Dialogo As S9_Funcoes.Dialogo, e As S9_Funcoes.Dialogo_Concluido_EventArgs) Handles _Dlg_Apagar_Produto.Dialogo_Concluido
        ' Only an explicit "Não" cancels; any other selected button goes on to removal.
        If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

        Try

            ' Copies the selection into a new list, so Remove_Produtos gets a snapshot rather than
            ' the grid's live SelectedItems.
            Dim Remove As New List(Of Produtos_Promo)
            Remove.AddRange(From A In Me.Grid_Produtos.SelectedItems Select CType(A, Produtos_Promo))

            Tela_Pai.Controlador.Remove_Produtos(Remove)

        Catch ex As Exception
            ' A failed cast or removal is shown to the user as an error dialog with the exception
            ' message instead of propagating.
            Dim Dialogo_Erro As S9_Funcoes.Dialogo
            Dialogo_Erro = New S9_Funcoes.Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, False, "", True, False)

        End Try
    End Sub

#End Region

End Class
