' Code-behind for a WPF control where the user builds and orders the list of fields for price
' printing, with every change applied to the parent screen's controller. Tela_Pai finds the parent
' screen on first use and subscribes to the controller's selected-field collection so that a hint
' balloon fades in and out. Drag reordering runs in three steps: PreviewMouseDown records a start
' point, MouseMove starts the drag once the pointer has moved far enough, and Drop reorders the
' controller's list. MouseUp resets the start point to (0,0), which Posicao_Diferente treats as
' "no drag started". The width, paper-format and column-spacing handlers all call the controller's
' size-limit check.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports JaltaRioControls
Imports S9_Classes
Imports S9_Funcoes

Partial Public Class UC_Imprime_Preco_Geral

#Region " Variaveis "

    ''' <summary>
    ''' Declared without a type. It holds the point captured on mouse down and is reset to (0,0) on
    ''' mouse up. While it is still Nothing, it reaches Posicao_Diferente as a default Point, so no
    ''' drag can start.
    ''' </summary>
    Private _Posicao_Mouse
    ''' <summary>
    ''' Cached parent screen. The Tela_Pai getter fills it.
    ''' </summary>
    Private _Tela_Pai As Tela_Imprime_Preco

#End Region

#Region " Campos "

    ''' <summary>
    ''' The getter searches the visual tree for the nearest Tela_Imprime_Preco ancestor and caches
    ''' the result. If none is found, it returns Nothing and searches again on the next access. The
    ''' setter only stores the value and does not subscribe to collection changes.
    ''' </summary>
    Public Property Tela_Pai() As Tela_Imprime_Preco
        Get

            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Imprime_Preco)(Me, Nothing)
                If _Tela_Pai IsNot Nothing Then
                    ' Removing before adding keeps exactly one subscription if the lookup runs
                    ' again after the field has been cleared through the setter.
                    RemoveHandler _Tela_Pai.Controlador.Lista_Tela_Selecionados.CollectionChanged, AddressOf Lista_Tela_Selecionados_CollectionChanged
                    AddHandler _Tela_Pai.Controlador.Lista_Tela_Selecionados.CollectionChanged, AddressOf Lista_Tela_Selecionados_CollectionChanged
                End If
            End If

            Return _Tela_Pai
        End Get
        Set(value As Tela_Imprime_Preco)
            _Tela_Pai = value
        End Set
    End Property

#End Region

#Region " Rotinas Privadas "

    Private Sub Button_Adicionar_Click(sender As Object, e As RoutedEventArgs) Handles Button_Adicionar.Click

        Dim Controle As New S9_Telas.UC_Imprime_Preco_Geral_Campos_Impressao

        Me.Tela_Pai.DChecker.Forcar_Carregar(True)
        Exibir_Tela(Controle, Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    ''' <summary>
    ''' The Static variable keeps the popup between clicks, so a new help popup is created only when
    ''' none exists or the previous one is closed. Repeated clicks therefore never stack popups.
    ''' </summary>
    Private Sub B_Ajuda_Adiciona_Coluna_Click(sender As Object, e As RoutedEventArgs) Handles B_Ajuda_Adiciona_Coluna.Click
        Static Tela_Ajuda As UC_Ajuda_Arrasta_Colunas
        If Tela_Ajuda Is Nothing OrElse Tela_Ajuda.Situacao = JaltaRioPopup_Situacao.Fechado Then
            Tela_Ajuda = New UC_Ajuda_Arrasta_Colunas
            Tela_Ajuda.Mostrar(Me, Me.B_Ajuda_Adiciona_Coluna)
        End If
    End Sub

    Private Sub Button_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles Button_Apagar.Click

        Dim Mensagem As Dialogo
        Dim Opcoes() As String
        Dim Estilos() As String

        ' With nothing selected, the user gets a message and no confirmation is asked.
        If Lista_Impressao.SelectedItems.Count = 0 Then
            Mensagem = New Dialogo(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Remover", "Selecione ao menos um campo para remover.", , , , , , , Me.Lista_Impressao)
            Exit Sub
        End If

        ' The selection is copied now, so the confirmation callback removes exactly the items that
        ' were selected when the button was clicked.
        Dim Lista_Impressora_Apagar As New List(Of S9_Classes.Campos_Config_Preco_Selecao)
        Lista_Impressora_Apagar.AddRange(From Item As S9_Classes.Campos_Config_Preco_Selecao In Lista_Impressao.SelectedItems)

        ReDim Opcoes(1)
        Opcoes(0) = "Sim"
        Opcoes(1) = "Não"
        ReDim Estilos(1)
        Estilos(0) = "Estilo_Botao_Apagar"
        Estilos(1) = "Estilo_Botao_Busca"
        Mensagem = New Dialogo(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Remover", "Deseja realmente remover o(s) campo(s) selecionado(s)?", Opcoes, Estilos, , "Não", , , Me.Button_Apagar)

        AddHandler Mensagem.Dialogo_Concluido, Sub(Dialogo_Mensagem As Dialogo, Parametros As Dialogo_Concluido_EventArgs)

                                                   ' Only the "Não" answer cancels; any other selected
                                                   ' button goes on with the removal.
                                                   If Dialogo_Mensagem.Botao_Selecionado = "Não" Then Exit Sub

                                                   Try

                                                       ' After the selected items are removed,
                                                       ' Adiciona_Campos is called again. Any exception
                                                       ' from either call is shown in a dialog instead of
                                                       ' propagating.
                                                       Me.Tela_Pai.Controlador.Remove_Item_Selecao(Lista_Impressora_Apagar)
                                                       Me.Tela_Pai.Controlador.Adiciona_Campos()

                                                   Catch ex As Exception
                                                       Dialogo.Exibir(Me._Tela_Pai.Tela_Raiz, Me._Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, , , , , , , Me.Button_Apagar)
                                                   End Try

                                               End Sub

    End Sub

    Private Sub Numerico_Largura_Valor_Changed(sender As Object, e As RoutedEventArgs)
        Rotina_Verificar_Tamanho_Limite()
    End Sub

    Private Sub Formato_Papel_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Rotina_Verificar_Tamanho_Limite()
    End Sub

    Private Sub Espaco_Entre_Colunas_Valor_Changed(sender As Object, e As RoutedEventArgs)
        Rotina_Verificar_Tamanho_Limite()
    End Sub

    ''' <summary>
    ''' Public so other code can trigger the check. It does nothing while the parent screen or its
    ''' controller is not available yet.
    ''' </summary>
    Public Sub Rotina_Verificar_Tamanho_Limite()
        If Me.Tela_Pai IsNot Nothing Then
            If Me.Tela_Pai.Controlador Is Nothing Then Exit Sub
            Me.Tela_Pai.Controlador.Verifica_Tamanho_Limite_Campos()
        End If
    End Sub

    Private Sub UC_Imprime_Preco_Geral_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Loaded can fire again when the control is re-added to the tree, so the Static flag
        ' installs the item style only once.
        Static Carregado As Boolean
        If Carregado Then Exit Sub
        Carregado = True

        ' Each list item accepts drops. MouseMove goes to the drag-start handler, despite that
        ' handler's name. PreviewMouseDown records the start point, and Drop performs the reorder.
        Dim Estilo_Retorno As Style = New Style(GetType(ListBoxItem))
        Estilo_Retorno.Setters.Add(New Setter(ListBoxItem.AllowDropProperty, True))
        Estilo_Retorno.Setters.Add(New EventSetter(ListBoxItem.MouseMoveEvent, New MouseEventHandler(AddressOf s_PreviewMouseLeftButtonDown)))
        Estilo_Retorno.Setters.Add(New EventSetter(ListBoxItem.DropEvent, New DragEventHandler(AddressOf Me.Lista_Impressao_Drop)))
        Estilo_Retorno.Setters.Add(New EventSetter(ListBoxItem.PreviewMouseDownEvent, New MouseButtonEventHandler(AddressOf Me.Lista_Impressao_MouseDown)))
        Me.Lista_Impressao.ItemContainerStyle = Estilo_Retorno

    End Sub

    Private Sub Lista_Impressao_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Me._Posicao_Mouse = e.GetPosition(Me.Lista_Impressao)
    End Sub

    Private Sub s_PreviewMouseLeftButtonDown(sender As Object, e As MouseEventArgs)

        ' The cached field is read directly, so no tree lookup happens on every mouse move.
        If Me._Tela_Pai IsNot Nothing Then
            Me._Tela_Pai.DChecker.Forcar_Carregar(True)
        End If

        Dim Posicao_Mouse_Atual As Point = e.GetPosition(Me.Lista_Impressao)
        Dim Botao_Esquerdo As Boolean = e.LeftButton = MouseButtonState.Pressed

        ' The drag starts only while the left button is held and the pointer is beyond the
        ' threshold from the recorded start point.
        If Botao_Esquerdo And Me.Posicao_Diferente(Posicao_Mouse_Atual, Me._Posicao_Mouse) Then

            Dim Lista_Retorno As ListBoxItem = TryCast(sender, ListBoxItem)
            If Lista_Retorno.DataContext Is Nothing Then Exit Sub

            ' The item's data object is the drag payload, and Lista_Impressao_Drop reads it back
            ' by its type.
            DragDrop.DoDragDrop(Lista_Retorno, Lista_Retorno.DataContext, DragDropEffects.Link)

        End If

    End Sub

    ''' <summary>
    ''' Returns False when either point is (0,0), because that value means no start point is
    ''' recorded. Otherwise both axes must stay within 5 units to count as unmoved. Example: start
    ''' (10,10), current (14,16) gives dy = 6, so True; current (13,14) gives False.
    ''' </summary>
    Private Function Posicao_Diferente(Posicao_Atual As Point, Posicao_Velha As Point) As Boolean

        If Posicao_Atual.X = 0 AndAlso Posicao_Atual.Y = 0 Then
            Exit Function
        End If
        If Posicao_Velha.X = 0 AndAlso Posicao_Velha.Y = 0 Then
            Exit Function
        End If

        Dim X As Double
        Dim Y As Double
        X = Posicao_Atual.X - Posicao_Velha.X
        Y = Posicao_Atual.Y - Posicao_Velha.Y

        If Math.Abs(X) <= 5 AndAlso Math.Abs(Y) <= 5 Then
            Posicao_Diferente = False
        Else
            Posicao_Diferente = True
        End If

    End Function

    Private Sub Lista_Impressao_Drop(sender As Object, e As DragEventArgs)
        Dim Fabrica_Area_Origem As S9_Classes.Campos_Config_Preco_Selecao

        ' The dragged item comes from the drag data, and sender is the item it was dropped on. The
        ' indices come from the ListBox items but are applied to the controller list, so both must
        ' be in the same order.
        Dim Fabrica_Area_Move As S9_Classes.Campos_Config_Preco_Selecao = TryCast(e.Data.GetData(GetType(Campos_Config_Preco_Selecao)), S9_Classes.Campos_Config_Preco_Selecao)
        Fabrica_Area_Origem = TryCast(CType(sender, ListBoxItem).DataContext, S9_Classes.Campos_Config_Preco_Selecao)

        Dim Index_Fabrica_Area_Move As Integer = Me.Lista_Impressao.Items.IndexOf(Fabrica_Area_Move)
        Dim Index_Fabrica_Area_Origem As Integer = Me.Lista_Impressao.Items.IndexOf(Fabrica_Area_Origem)


        If Fabrica_Area_Move Is Nothing Then Exit Sub

        ' Moving down: insert after the target, then remove the old index, which the later
        ' insertion does not shift. Example: dragging index 1 onto 3 inserts at 4, removes 1, and
        ' the item ends at index 3.
        If Index_Fabrica_Area_Move < Index_Fabrica_Area_Origem Then
            Me.Tela_Pai.Controlador.Lista_Tela_Selecionados.Insert(Index_Fabrica_Area_Origem + 1, Fabrica_Area_Move)
            Me.Tela_Pai.Controlador.Lista_Tela_Selecionados.RemoveAt(Index_Fabrica_Area_Move)
        Else
            ' Moving up, or onto itself: insertion at the target shifts the original item one
            ' place, so it is removed at Move+1. Example: dragging 3 onto 1 inserts at 1 and
            ' removes 4. Dropping an item on itself leaves the list unchanged.
            Dim Posicao_Periferia As Integer = Index_Fabrica_Area_Move + 1
            If Me.Tela_Pai.Controlador.Lista_Tela_Selecionados.Count + 1 > Posicao_Periferia Then
                Me.Tela_Pai.Controlador.Lista_Tela_Selecionados.Insert(Index_Fabrica_Area_Origem, Fabrica_Area_Move)
                Me.Tela_Pai.Controlador.Lista_Tela_Selecionados.RemoveAt(Posicao_Periferia)
            End If
        End If


        ' Only when the controller confirms the reorganisation does the target index become
        ' selected and the change flag get ticked.
        If Me.Tela_Pai.Controlador.Reorganiza_Posicao_Itens Then
            Me.Lista_Impressao.SelectedIndex = Index_Fabrica_Area_Origem
            Me.Ocorreu_Alteracao_Lista.IsChecked = True
        End If

    End Sub


    Private Sub Me_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Me.MouseUp
        ' (0,0) marks "no start point", which blocks further drags until the next mouse down.
        Me._Posicao_Mouse = New Point(0, 0)
    End Sub

    ''' <summary>
    ''' With more than one selected field, the balloon fades in over 100 ms and starts fading out
    ''' after 6 s. Otherwise it fades out in 100 ms. Each collection change starts a new storyboard
    ''' on the same opacity property.
    ''' </summary>
    Private Sub Lista_Tela_Selecionados_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)

        If Me.Tela_Pai.Controlador.Lista_Tela_Selecionados.Count > 1 Then

            Dim Animacao_Visibilidade As Storyboard = New Storyboard
            Dim Animacao_1 As DoubleAnimation = New DoubleAnimation

            Animacao_1.To = 1
            Animacao_1.Duration = TimeSpan.FromMilliseconds(100)
            Storyboard.SetTarget(Animacao_1, Me.Balao_Adicione_Passos)
            Storyboard.SetTargetProperty(Animacao_1, New PropertyPath("Opacity"))

            Dim Animacao_2 As DoubleAnimation = New DoubleAnimation
            Animacao_2.To = 0
            Animacao_2.Duration = TimeSpan.FromMilliseconds(100)
            Animacao_2.BeginTime = TimeSpan.FromMilliseconds(6000)
            Storyboard.SetTarget(Animacao_2, Me.Balao_Adicione_Passos)
            Storyboard.SetTargetProperty(Animacao_2, New PropertyPath("Opacity"))

            Animacao_Visibilidade.Children.Add(Animacao_1)
            Animacao_Visibilidade.Children.Add(Animacao_2)

            Animacao_Visibilidade.Begin()

        Else

            Dim Animacao_Visibilidade As Storyboard = New Storyboard
            Dim Animacao As DoubleAnimation = New DoubleAnimation

            Animacao.To = 0
            Animacao.Duration = TimeSpan.FromMilliseconds(100)
            Storyboard.SetTarget(Animacao, Me.Balao_Adicione_Passos)
            Storyboard.SetTargetProperty(Animacao, New PropertyPath("Opacity"))

            Animacao_Visibilidade.Children.Add(Animacao)
            Animacao_Visibilidade.Begin()

        End If

    End Sub

    Private Sub Nome_Config_LostFocus(sender As Object, e As RoutedEventArgs) Handles Nome_Config.LostFocus
        ' An empty name is not checked. A name that the controller reports as existing gets a
        ' warning message on the field.
        If Me.Nome_Config.Text <> "" Then
            If Me.Tela_Pai.Controlador.Ja_Existe_Nome(Me.Nome_Config.Text) Then
                Me.Nome_Config.Mensagem_Atencao = "Já existe uma configuração com esse mesmo nome cadastrado."
            End If
        End If
    End Sub

#End Region

End Class
