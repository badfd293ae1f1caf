' Code-behind for a WPF user control that lists the items of a stock count in an Xceed DataGrid
' and writes each edit straight to the Contagem_Estoque_Itens table. Edits reach Gravar_Alteracoes
' by several routes: handlers attached on Loaded for mouse, click and key events, check box
' changes, numeric text box input and the clear button, and each save recomputes Diferenca before
' the UPDATE. Three buttons put zero on uncounted items, one each for general, lot and serial
' counts. Each button checks a permission and the count's product type, then opens a confirmation
' dialog held in a WithEvents field; that dialog's completion handler zeroes the items off the UI
' thread, logs the action and reloads the count. Row buttons open separate lot or serial entry
' screens after clearing the previous values on the shared products controller. Tela_Pai must be
' assigned before any handler runs, since every handler reaches the count controller through it.
Imports System.Data.Entity
Imports S9_Classe_Dados.Util
Imports Xceed.Wpf.DataGrid
Imports S9_Classes.Classe_Contagem_Estoque
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados

Public Class UC_Contagem_Produtos

#Region "Propriedades"
    ''' <summary>
    ''' Parent screen giving access to the count controller (permissions, the current count in
    ''' Linha, the products sub-controller) and to the root and own screens that host every dialog
    ''' opened here.
    ''' </summary>
    Private _Tela_Pai As Tela_Contagem_Estoque
    Public Property Tela_Pai() As Tela_Contagem_Estoque
        Get
            Return _Tela_Pai
        End Get
        Set(value As Tela_Contagem_Estoque)
            _Tela_Pai = value
        End Set
    End Property

    Private _Commit As Boolean = False
#End Region

#Region "Eventos"

    ''' <summary>
    ''' Each confirmation dialog is kept in a WithEvents field so its Dialogo_Concluido event
    ''' reaches the matching handler below; assigning a new dialog to the field moves the handler
    ''' off the previous instance, so only the latest dialog of each kind is listened to.
    ''' </summary>
    Private WithEvents _Dialogo_Confirmar As Dialogo
    Private WithEvents _Dialogo_Confirmar_Lote As Dialogo
    Private WithEvents _Dialogo_Confirmar_Serie As Dialogo

#End Region

#Region "Botão Colocar 0 para não digitados"

    ''' <summary>
    ''' Lot variant: shows an informational dialog and stops when the user lacks the zero permission
    ''' or the current count is not of type Lote, otherwise asks for confirmation; the work itself
    ''' runs in _Dialogo_Confirmar_Dialogo_Concluido_Lote after "Sim".
    ''' </summary>
    Private Sub B_Colocar_Zero_Nao_Digitados_Lote_Click(sender As Object, e As RoutedEventArgs) Handles B_Colocar_Zero_Nao_Digitados_Lote.Click
        If Tela_Pai.Controlador_Contagem.Controlador_Permissoes.CONTAGEM_ESTOQUE_PODE_COLOCAR_ZERO = False Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                   "Atenção", "Este funcionário não tem permissão para colocar 0 para produtos não digitados.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Colocar_Zero_Nao_Digitados_Lote)
        Else
            ' Tipo_Produtos is compared with the code read from the enumerator through Ler_Codigo,
            ' not with the enum value itself.
            If Tela_Pai.Controlador_Contagem.Linha.Tipo_Produtos <> Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Lote) Then
                Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                       "Atenção", "Esta opção só está disponível para contagem do tipo Lote.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Colocar_Zero_Nao_Digitados_Lote)
            Else
                _Dialogo_Confirmar_Lote = New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                                                      "Atenção", "Essa operação não poderá ser desfeita, deseja prosseguir?",
                                                      New String() {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                                      False, "Não", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Colocar_Zero_Nao_Digitados_Lote)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same checks as the lot button, with Serie as the only accepted type; the confirmation is
    ''' handled by _Dialogo_Confirmar_Dialogo_Concluido_Serie.
    ''' </summary>
    Private Sub B_Colocar_Zero_Nao_Digitados_Serie_Click(sender As Object, e As RoutedEventArgs) Handles B_Colocar_Zero_Nao_Digitados_Serie.Click
        If Tela_Pai.Controlador_Contagem.Controlador_Permissoes.CONTAGEM_ESTOQUE_PODE_COLOCAR_ZERO = False Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                   "Atenção", "Este funcionário não tem permissão para colocar 0 para produtos não digitados.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Colocar_Zero_Nao_Digitados_Serie)
        Else
            If Tela_Pai.Controlador_Contagem.Linha.Tipo_Produtos <> Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Serie) Then
                Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                       "Atenção", "Esta opção só está disponível para contagem do tipo Série.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Colocar_Zero_Nao_Digitados_Serie)
            Else
                _Dialogo_Confirmar_Serie = New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                                                      "Atenção", "Essa operação não poderá ser desfeita, deseja prosseguir?",
                                                      New String() {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                                      False, "Não", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Colocar_Zero_Nao_Digitados_Serie)
            End If
        End If
    End Sub

    ''' <summary>
    ''' General variant for counts that are neither lot nor serial, confirmed through
    ''' _Dialogo_Confirmar.
    ''' </summary>
    Private Sub B_Colocar_Zero_Nao_Digitados_Click(sender As Object, e As RoutedEventArgs) Handles B_Colocar_Zero_Nao_Digitados.Click

        If Tela_Pai.Controlador_Contagem.Controlador_Permissoes.CONTAGEM_ESTOQUE_PODE_COLOCAR_ZERO = False Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                   "Atenção", "Este funcionário não tem permissão para colocar 0 para produtos não digitados.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Colocar_Zero_Nao_Digitados)
        Else
            ' Only the Mercadorias and Composicao codes pass; a count of any other type, such as
            ' Lote, gets the refusal message.
            If Not New String() {Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Mercadorias), Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Composicao)}.Contains(Tela_Pai.Controlador_Contagem.Linha.Tipo_Produtos) Then

                Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                   "Atenção", "Esta opção não esta disponível para contagem do tipo Lote ou Série.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Colocar_Zero_Nao_Digitados)
            Else
                _Dialogo_Confirmar = New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                                                      "Atenção", "Essa operação não poderá ser desfeita, deseja prosseguir?",
                                                      New String() {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                                      False, "Não", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Colocar_Zero_Nao_Digitados)
            End If
        End If
    End Sub

    'CONTAGEM SERIE ZERAR ITENS'
    Private Async Sub _Dialogo_Confirmar_Dialogo_Concluido_Serie(Dialogo As Dialogo, e As S9_Funcoes.Dialogo_Concluido_EventArgs) Handles _Dialogo_Confirmar_Serie.Dialogo_Concluido
        ' Any answer other than "Sim", including the default "Não", leaves the count untouched.
        If e.Botao_Clicado = "Sim" Then
            ' The progress dialog is closed after the Try block, so it goes away whether the
            ' zeroing succeeds or throws.
            Dim Dialogo_Em_Andamento = S9_Funcoes.Dialogo_Em_Andamento.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si)
            Try
                ' Zeroing and logging run on a pool thread; an exception thrown inside surfaces at
                ' the Await and lands in the Catch, and the log line is written only when the
                ' zeroing did not throw.
                Await Task.Run(Sub()
                                   Tela_Pai.Controlador_Contagem.Colocar_Zero_Para_Nao_Digitados(Enum_Tipo_Zerar_Estoque.Series)
                                   Dim mensagem = "Colocou 0 para Séries não digitadas, na contagem " & _Tela_Pai.Controlador_Contagem.Linha.Numero

                                   Log.Log.Escrever(Log.Enum.Modulo._Estoque, Log.Enum.Telas.T0112_Contagem_Estoque, Log.Enum.Acao_INTERMEDIARIO.Alterar, mensagem)
                               End Sub)
                ' After the Await, execution is back on the UI thread, where the count is reloaded
                ' so the screen reflects the zeroed series.
                Tela_Pai.Controlador_Contagem.Carregar()
            Catch ex As Exception
                Dialogo_Modal.Mostrar("Atenção", ex.Message, B_Colocar_Zero_Nao_Digitados_Serie)
            End Try
            Dialogo_Em_Andamento.Fechar(Sub()

                                        End Sub)
        End If
    End Sub
    '============================'

    'CONTAGEM LOTE ZERAR ITENS'
    Private Async Sub _Dialogo_Confirmar_Dialogo_Concluido_Lote(Dialogo As Dialogo, e As S9_Funcoes.Dialogo_Concluido_EventArgs) Handles _Dialogo_Confirmar_Lote.Dialogo_Concluido
        ' Same flow as the series handler, passing Enum_Tipo_Zerar_Estoque.Lote and logging a
        ' lot-specific message.
        If e.Botao_Clicado = "Sim" Then
            Dim Dialogo_Em_Andamento = S9_Funcoes.Dialogo_Em_Andamento.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si)
            Try
                Await Task.Run(Sub()
                                   Tela_Pai.Controlador_Contagem.Colocar_Zero_Para_Nao_Digitados(Enum_Tipo_Zerar_Estoque.Lote)
                                   Dim mensagem = "Colocou 0 para lotes não digitados, na contagem " & _Tela_Pai.Controlador_Contagem.Linha.Numero

                                   Log.Log.Escrever(Log.Enum.Modulo._Estoque, Log.Enum.Telas.T0112_Contagem_Estoque, Log.Enum.Acao_INTERMEDIARIO.Alterar, mensagem)
                               End Sub)
                Tela_Pai.Controlador_Contagem.Carregar()
            Catch ex As Exception
                Dialogo_Modal.Mostrar("Atenção", ex.Message, B_Colocar_Zero_Nao_Digitados_Lote)
            End Try
            Dialogo_Em_Andamento.Fechar(Sub()

                                        End Sub)
        End If
    End Sub
    '============================'

    Private Async Sub _Dialogo_Confirmar_Dialogo_Concluido(Dialogo As Dialogo, e As S9_Funcoes.Dialogo_Concluido_EventArgs) Handles _Dialogo_Confirmar.Dialogo_Concluido
        ' Same flow as the lot and series handlers, for general counts.
        If e.Botao_Clicado = "Sim" Then
            Dim Dialogo_Em_Andamento = S9_Funcoes.Dialogo_Em_Andamento.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si)
            Try
                Await Task.Run(Sub()
                                   ' Called with no zero type, unlike the lot and series handlers.
                                   Tela_Pai.Controlador_Contagem.Colocar_Zero_Para_Nao_Digitados()

                                   Dim mensagem = "Colocou 0 para não digitados, na contagem " & _Tela_Pai.Controlador_Contagem.Linha.Numero

                                   Log.Log.Escrever(Log.Enum.Modulo._Estoque, Log.Enum.Telas.T0112_Contagem_Estoque, Log.Enum.Acao_INTERMEDIARIO.Alterar, mensagem)
                               End Sub)
                Tela_Pai.Controlador_Contagem.Carregar()
            Catch ex As Exception
                Dialogo_Modal.Mostrar("Atenção", ex.Message, B_Colocar_Zero_Nao_Digitados)
            End Try
            Dialogo_Em_Andamento.Fechar(Sub()

                                        End Sub)
        End If
    End Sub

#End Region

#Region "Botão Ajuda"

    Private Sub B_Ajuda_Produtos_Contagem_MouseUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles B_Ajuda_Produtos_Contagem.MouseUp
        ' A Static local in an instance method lives once per control instance, so the last popup
        ' opened is remembered across clicks.
        Static _helpPopup As Ajuda_Produtos_Contagem
        ' A new popup is created only when none exists or the previous one is closed, so repeated
        ' clicks do not stack copies.
        If _helpPopup Is Nothing OrElse _helpPopup.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            _helpPopup = New Ajuda_Produtos_Contagem
            _helpPopup.Mostrar(Me, B_Ajuda_Produtos_Contagem)
        End If
    End Sub

#End Region

    Private Sub DataGrid_Produtos_SelectionChanged() Handles DataGrid_Produtos.SelectionChanged
        ' A Nothing selection is ignored, so the photo lookup only ever receives a real row.
        If DataGrid_Produtos.SelectedItem Is Nothing Then Exit Sub
        Dim Linha_Selecionada As S9_Classe_Dados.View_Contagem_Estoque_Itens = DataGrid_Produtos.SelectedItem
        Tela_Pai.Controlador_Contagem.Controlador_Contagem_Produtos.Pesquisa_Foto_Produto_Atual(Linha_Selecionada)
    End Sub

#Region "DataTemplates WhatsThis"

    Private Sub UC_Contagem_Produtos_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire again whenever the control re-enters the visual tree; this per-instance
        ' flag makes sure the four handlers are attached only once, otherwise each event would
        ' save the row several times.
        Static _handlersAttached As Boolean = False
        If _handlersAttached Then Exit Sub
        _handlersAttached = True

        ' Handlers added on the control itself receive routed events bubbling from any child, so a
        ' mouse release, button click or key press anywhere inside saves the selected row;
        ' PreviewKeyDown and KeyDown are both attached, so one key press can trigger two saves.
        Me.AddHandler(UIElement.MouseUpEvent, New RoutedEventHandler(AddressOf Me.EditEnded_RoutedEvent))
        Me.AddHandler(System.Windows.Controls.Primitives.ButtonBase.ClickEvent, New RoutedEventHandler(AddressOf Me.EditEnded_RoutedEvent))

        Me.AddHandler(UIElement.PreviewKeyDownEvent, New RoutedEventHandler(AddressOf Me.EditEnded_RoutedEvent))
        Me.AddHandler(UIElement.KeyDownEvent, New RoutedEventHandler(AddressOf Me.EditEnded_RoutedEvent))

    End Sub

#End Region

#Region "Séries"

    Private Sub B_Lancar_Series_Click(sender As Object, e As RoutedEventArgs)
        ' Only visual elements can be walked up to their grid row.
        If Not TypeOf e.OriginalSource Is UIElement Then Exit Sub

        ' Clears the last serial on the shared products controller so the entry screen starts
        ' empty.
        Tela_Pai.Controlador_Contagem.Controlador_Contagem_Produtos.Serie = "" 'Limpa série anterior
        ' Walks up from the clicked element to the Xceed Row, whose DataContext is the count item
        ' of that line.
        Dim Linha_Selecionada = Arvore_Visual.Localiza_Visual_Parent(Of Row)(e.OriginalSource)
        Dim Item = DirectCast(Linha_Selecionada.DataContext, S9_Classe_Dados.View_Contagem_Estoque_Itens)

        ' The entry screen receives the controller, the item and the grid, and is shown over the
        ' parent screens.
        Dim Tela_Lancar_Serie As New UC_Contagem_Produtos_Series(Tela_Pai.Controlador_Contagem, Item, DataGrid_Produtos)
        Modulo_Animacoes.Exibir_Tela(Tela_Lancar_Serie, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True)

    End Sub

#End Region

#Region "Lotes"

    Private Sub B_Lancar_Lotes_Click(sender As Object, e As RoutedEventArgs)
        If Not TypeOf e.OriginalSource Is UIElement Then Exit Sub

        ' Lot and both dates are reset on the shared controller so nothing from the previously
        ' edited lot carries over.
        Tela_Pai.Controlador_Contagem.Controlador_Contagem_Produtos.Lote = "" 'Limpa lote anterior
        Tela_Pai.Controlador_Contagem.Controlador_Contagem_Produtos.Data_Fabricacao = Nothing 'Limpa data Fabricação anterior
        Tela_Pai.Controlador_Contagem.Controlador_Contagem_Produtos.Data_Validade = Nothing 'Limpa data Validade anterior

        ' The row is found from the clicked element, so the lot screen opens for the line whose
        ' button was pressed even if another line is selected.
        Dim Linha_Selecionada = Arvore_Visual.Localiza_Visual_Parent(Of Row)(e.OriginalSource)
        Dim Item = DirectCast(Linha_Selecionada.DataContext, S9_Classe_Dados.View_Contagem_Estoque_Itens)

        Dim Tela_Lancar_Lote As New UC_Contagem_Produtos_Lotes(Tela_Pai.Controlador_Contagem, Item, DataGrid_Produtos)
        Modulo_Animacoes.Exibir_Tela(Tela_Lancar_Lote, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True)

    End Sub

    Private Sub B_Limpar_Click(sender As Object, e As RoutedEventArgs)
        Dim Item_Selecionado As S9_Classe_Dados.View_Contagem_Estoque_Itens = DataGrid_Produtos.SelectedItem

        ' Nothing marks the item as not counted; Gravar_Alteracoes then stores a difference of 0
        ' and writes NULL to Qtde_Digitada.
        Item_Selecionado.Qtde_Digitada = Nothing
        Gravar_Alteracoes(Item_Selecionado)
    End Sub

#End Region

    Private Sub EditEnded_RoutedEvent(sender As Object, e As RoutedEventArgs)

        ' Runs for every routed event attached on Loaded; it saves only when the grid's selected
        ' item is a count item.
        If Not DataGrid_Produtos.SelectedItem Is Nothing AndAlso TypeOf DataGrid_Produtos.SelectedItem Is View_Contagem_Estoque_Itens Then
            'update changes made to the datagrid cell's textbox control
            If TypeOf e.OriginalSource Is JaltaRioTextBoxNumerico Then
                ' When the event comes from a numeric box, its Valor binding is pushed into the
                ' item first, so the save includes the value just typed.
                Dim XceedTextBoxNumerico = DirectCast(e.OriginalSource, JaltaRioTextBoxNumerico)
                XceedTextBoxNumerico.GetBindingExpression(JaltaRioTextBoxNumerico.ValorProperty).UpdateSource()
            End If
            Gravar_Alteracoes(DataGrid_Produtos.SelectedItem)
        End If

    End Sub

    Private Sub CheckBox_Checked(sender As Object, e As RoutedEventArgs)

        If (TypeOf e.OriginalSource Is CheckBox) Then

            Dim Check As CheckBox = DirectCast(e.OriginalSource, CheckBox)

            ' The check box is refreshed from its source and then pushes its state back, before
            ' the item is saved.
            Check.GetBindingExpression(CheckBox.IsCheckedProperty).UpdateTarget()
            Check.GetBindingExpression(CheckBox.IsCheckedProperty).UpdateSource()

            ' The row is located from the check box rather than from the grid selection, so
            ' ticking a box on an unselected line saves that line.
            Dim Linha = Arvore_Visual.Localiza_Visual_Parent(Of Row)(Check)
            If TypeOf Linha.DataContext Is View_Contagem_Estoque_Itens Then
                Dim Item = DirectCast(Linha.DataContext, View_Contagem_Estoque_Itens)
                Try
                    Gravar_Alteracoes(Item)
                Catch ex As Exception
                    ' Save errors are shown in a modal dialog instead of propagating out of the
                    ' event handler.
                    Dialogo_Modal.Mostrar("Atenção", ex.Message, Check)
                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same sequence as CheckBox_Checked, for numeric text boxes: push the binding, find the row
    ''' through the visual tree, save, and show any error.
    ''' </summary>
    Private Sub XceedTextBoxNumerico_PreviewTextInput_WasFired(sender As Object, e As RoutedEventArgs)
        If (TypeOf e.OriginalSource Is XceedTextBoxNumerico) Then
            Dim Check As XceedTextBoxNumerico = DirectCast(e.OriginalSource, XceedTextBoxNumerico)

            Check.GetBindingExpression(JaltaRioTextBoxNumerico.ValorProperty).UpdateTarget()
            Check.GetBindingExpression(JaltaRioTextBoxNumerico.ValorProperty).UpdateSource()

            Dim Linha = Arvore_Visual.Localiza_Visual_Parent(Of Row)(Check)
            If TypeOf Linha.DataContext Is View_Contagem_Estoque_Itens Then
                Dim Item = DirectCast(Linha.DataContext, View_Contagem_Estoque_Itens)
                Try
                    Gravar_Alteracoes(Item)
                Catch ex As Exception
                    Dialogo_Modal.Mostrar("Atenção", ex.Message, Check)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Recomputes the item's difference in memory and persists digitized quantity, difference,
    ''' editor and correction flag for that single row.
    ''' </summary>
    Private Sub Gravar_Alteracoes(Item As View_Contagem_Estoque_Itens)
        'Recalcula Diferença
        If Item.Qtde_Digitada IsNot Nothing Then
            ' Difference is counted minus existing: 8 counted against 10 existing gives -2, and 12
            ' gives 2.
            Item.Diferenca = Item.Qtde_Digitada - Item.Qtde_Existente
        Else
            ' An uncounted item gets a difference of 0 rather than minus its existing stock.
            Item.Diferenca = 0
        End If
        ' A new connection is opened for each save and disposed by Using, so every edit is its own
        ' round trip.
        Using Conexao = S9_Classe_Dados.S9DbContext.Conectar(S9_Ambiente.Ambiente.Banco_Dados.Conexao_Shop9,
                                                     S9_Ambiente.Ambiente.Banco_Dados.Caminho_ArqID)
            Dim SqlCommand = ""
            SqlCommand &= "UPDATE Contagem_Estoque_Itens "
            ' GETDATE() stamps the change with the database server's clock, not the client's.
            SqlCommand &= "SET Data_Alteracao = GETDATE(), Qtde_Digitada = {0}, Diferenca = {1}, Ordem_Funcionario_Alteracao = {2}, Corrigir = {3} "
            SqlCommand &= "WHERE Ordem = {4}"

            ' ExecuteSqlCommand turns {0} to {4} into parameters in argument order; an empty
            ' nullable boxed by CObj is Nothing, so If substitutes DBNull.Value and the column
            ' becomes NULL, and the same holds for Corrigir; the row is matched by the item's
            ' Ordem and the editor is the current user's Ordem.
            Conexao.Database.ExecuteSqlCommand(SqlCommand, If(CObj(Item.Qtde_Digitada), DBNull.Value), Item.Diferenca,
                                               S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Ordem, If(CObj(Item.Corrigir), DBNull.Value), Item.Ordem)

        End Using
    End Sub

End Class
