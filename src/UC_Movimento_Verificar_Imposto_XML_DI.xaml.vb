' Code-behind for a control that lists the declarations (DI rows) of one movement item and lets
' the user add, edit and remove them. The item comes from the DataContext. The enclosing
' ImportarXmlProdutoGeralControl supplies the screens that dialogs are shown on. Adding and
' editing both position the item's Controlador_Prod_Serv_DI on a row and then open
' Tela_Movimento_Verificar_Imposto_DI over the same DataContext. Removal waits for a confirmation
' dialog, whose completion handler does the delete.
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRio_Funcoes
Imports S9_Funcoes
Imports S9_Classes
Imports S9_Classe_Dados

Partial Public Class UC_Movimento_Verificar_Imposto_XML_DI

    ''' <summary>
    ''' Cached after the first lookup, so the visual-tree walk runs only while it is still Nothing;
    ''' the control must already sit inside an ImportarXmlProdutoGeralControl when first used.
    ''' </summary>
    Private _Tela_Pai As ImportarXmlProdutoGeralControl
    Public ReadOnly Property Tela_Pai As ImportarXmlProdutoGeralControl
        Get
            If _Tela_Pai Is Nothing Then _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of ImportarXmlProdutoGeralControl)(Me)
            Return _Tela_Pai
        End Get
    End Property

    ''' <summary>
    ''' Converts the DataContext on every read, so each method here assumes the control is bound to
    ''' a Movimento_Item.
    ''' </summary>
    Public ReadOnly Property Controlador_Item As Movimento_Item
        Get
            Return DataContext
        End Get
    End Property

    Private Sub B_Adicionar_Item_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Item.Click

        Dim Screen As New Tela_Movimento_Verificar_Imposto_DI
        Screen.DataContext = DataContext
        ' Nova_Linha runs before the copy below so that Controlador_Prod_Serv_DI.Linha is the
        ' fresh row receiving the copied values.
        Controlador_Item.Controlador_Prod_Serv_DI.Nova_Linha()


        Dim Ultimo_itens As Movimento_Item = (From Itens As Movimento_Item In Tela_Pai.Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos Where Itens.Controlador_Prod_Serv_DI IsNot Nothing AndAlso Itens.Controlador_Prod_Serv_DI.Lista IsNot Nothing AndAlso Itens.Controlador_Prod_Serv_DI.Lista.Count > 0 Order By Itens.Linha_Banco_Dados.Numero_Linha).FirstOrDefault
        If Ultimo_itens IsNot Nothing Then
            ' Within that item, the DI with the highest Numero_DI is the source; Transfere_Dados
            ' is also given the three Ordem field names.
            Dim Ultimo_Prod_Serv_DI As View_Movimento_Prod_Serv_DI = (From F As View_Movimento_Prod_Serv_DI In Ultimo_itens.Controlador_Prod_Serv_DI.Lista Order By F.Numero_DI Descending).FirstOrDefault
            If Ultimo_Prod_Serv_DI IsNot Nothing Then
                Transfere_Dados(Ultimo_Prod_Serv_DI, Controlador_Item.Controlador_Prod_Serv_DI.Linha, {"Ordem", "Ordem_Exportador", "Ordem_Movimento_Prod_Serv"}, Nothing, True)
            End If
        End If

        Exibir_Tela(Screen, Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, True, 300, 0, True, Sub() Screen.Text_Numero_DI.Focus())

        ' Once the screen closes, focus moves to the element after this control.
        AddHandler Screen.Fechou_Tela, Sub() Me.MoveFocus(New Input.TraversalRequest(Input.FocusNavigationDirection.Next))
    End Sub
    ''' <summary>
    ''' Shared by the edit button and double-click. With several rows selected, SelectedItem gives
    ''' one of them, and Acha1_DI positions the controller by its Ordem before the screen opens.
    ''' </summary>
    Public Sub Editar()

        If ListBox_DI_Valores.SelectedItems.Count = 0 Then Exit Sub
        Dim Item As View_Movimento_Prod_Serv_DI = ListBox_DI_Valores.SelectedItem

        Dim Screen As New Tela_Movimento_Verificar_Imposto_DI
        Screen.DataContext = DataContext
        Controlador_Item.Controlador_Prod_Serv_DI.Acha1_DI(Item.Ordem)
        Exibir_Tela(Screen, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Sub() Screen.Text_Numero_DI.Focus())

        AddHandler Screen.Fechou_Tela, Sub() Me.MoveFocus(New Input.TraversalRequest(Input.FocusNavigationDirection.Next))
    End Sub
    Private Sub B_Editar_item_Click(sender As Object, e As RoutedEventArgs) Handles B_Editar_item.Click
        ' Only an exact single selection reaches Editar; any other count shows a message and
        ' stops.
        If ListBox_DI_Valores.SelectedItems.Count = 0 Then
            Dim Dialogo As New Dialogo(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Editar", "Selecione uma declaração para editar.", Nothing, , , "", , , B_Apagar_Item)
            Exit Sub
        ElseIf ListBox_DI_Valores.SelectedItems.Count <> 1 Then
            Dim Dialogo As New Dialogo(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Remover", "Selecione apenas uma declaração para remover. Favor Corrigir.", Nothing, , , "", , , B_Apagar_Item)
            Exit Sub
        End If

        Editar()

    End Sub
    Private Sub B_Apagar_Item_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Item.Click

        If ListBox_DI_Valores.SelectedItems.Count = 0 Then
            Dim Dialogo As New Dialogo(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Remover", "Selecione ao menos uma declaração para remover.", Nothing, , , "", , , B_Apagar_Item)
            Exit Sub
        End If

        ' The selected rows are copied into a list that travels with the dialog, so the handler
        ' gets the rows chosen when the dialog opened.
        Dim Produto_del_prod_serv_DI As New List(Of View_Movimento_Prod_Serv_DI)
        Produto_del_prod_serv_DI.AddRange(From A As Object In ListBox_DI_Valores.SelectedItems Select Item = CType(A, View_Movimento_Prod_Serv_DI) Select Item)

        Dim OL As New Dialogo(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Remover", "Deseja realmente remover do banco de dados a(s) declaracão(ões) selecionada(s)?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, , "Não", , Produto_del_prod_serv_DI, B_Apagar_Item)
        AddHandler OL.Dialogo_Concluido, AddressOf Dialogo_Apagar_Concluido
    End Sub

    Private Sub Dialogo_Apagar_Concluido(Dialogo_Mensagem As Dialogo, Parametros As Dialogo_Concluido_EventArgs)

        ' Only "Não", which is also the dialog's default, cancels; any other button proceeds.
        If Dialogo_Mensagem.Botao_Selecionado = "Não" Then Exit Sub
        Dim Linha_del As List(Of View_Movimento_Prod_Serv_DI) = Parametros.Parametros_Adicionais
        Try
            Me.Controlador_Item.Controlador_Prod_Serv_DI.Remover_DI(Linha_del)
        Catch ex As Exception
            ' Failures from Remover_DI are reported in a dialog instead of leaving the event
            ' handler.
            Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Atenção", ex.Message)
        End Try


    End Sub

    Private Sub ListBox_DI_Valores_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles ListBox_DI_Valores.MouseDoubleClick
        If Not Funcoes.Verifica_Se_Clicou_ListBoxItem(e) Then Exit Sub

        If ListBox_DI_Valores.SelectedItems.Count <> 1 Then Exit Sub

        Editar()
    End Sub
End Class
