' A WPF control for searching and saving product batches. It works through a lot controller
' reached from the parent screen's own parent. Setting Tela_Pai subscribes to that controller's
' search-completed event. On first load the control starts a dirty checker over Tela_Raiz and runs
' an initial search; each search shows a circular wait screen that the completion handler hides.
' The save button is enabled only while the checker reports changes.
Imports System.Data.Entity
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Modulo_Animacoes
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classe_Dados

Public Class ProductBatchRegistrationControl
    Public Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs = S9_Ambiente.Enumerador.Tela_Origem_Logs.ProdServ_Lote
    Private WithEvents _DChecker As S9_DirtyChecker.DirtyChecker
    Private _Tela_Pai As FractionalStockScreen
    Public Property Tela_Pai() As FractionalStockScreen
        Get
            Return _Tela_Pai
        End Get
        Set(ByVal value As FractionalStockScreen)
            _Tela_Pai = value
            ' Search results reach this control only through this subscription, so Tela_Pai must
            ' be assigned before Loaded; otherwise the initial search's wait screen is never
            ' hidden.
            AddHandler Tela_Pai.Tela_Pai.Controlador_Produtos.Controlador_Lotes.Pesquisa_Concluida, AddressOf Pesquisa_Concluida
        End Set
    End Property
    Public Property Ordem_Prod_Serv As Integer
    Private WithEvents _Espera_Circular As Espera_Circular
    ''' <summary>
    ''' Runs when B_Gravar validates a save. On an exception, Ocorreu_Erro tells the button the save
    ''' failed, and the message is shown in a modal dialog.
    ''' </summary>
    Private Overloads Sub B_Gravar_Valida_Gravacao(ByVal sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Try
            _Tela_Pai.Tela_Pai.Controlador_Produtos.Controlador_Lotes.Gravar_Lista_Sync()
            ' Restarting makes the saved values the new baseline. It is skipped when
            ' Gravar_Lista_Sync throws, so unsaved edits still count as changes.
            _DChecker.Start()
        Catch ex As Exception
            e.Ocorreu_Erro = True
            Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, B_Gravar, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub
    Private Sub _DChecker_DirtyChanged(ByVal sender As Object, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar.IsEnabled = e.Dirty
    End Sub
    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' When the user chooses to keep pending changes, the method returns and the lot screen
        ' stays open.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar) Then Exit Sub
        Tela_Pai.Remove_Tela_Lote()
    End Sub
    Private _Ajuda_Lotes As Ajuda_Lotes_ProdServ
    Private Sub B_Ajuda_Lotes_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Lotes.MouseUp
        ' A new popup is created only when none exists or the previous one is hidden, so repeated
        ' clicks on a visible popup do nothing.
        If _Ajuda_Lotes Is Nothing OrElse _Ajuda_Lotes.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Oculto Then
            _Ajuda_Lotes = New Ajuda_Lotes_ProdServ
            _Ajuda_Lotes.Mostrar(Me, B_Ajuda_Lotes)
        End If
    End Sub
    Private Sub Buscar_Clicou_Lupa() Handles Buscar.Clicou_Lupa
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar) Then Exit Sub
        ' The wait screen is kept in a field so Pesquisa_Concluida can hide it when the controller
        ' reports the search result.
        _Espera_Circular = New Espera_Circular
        Exibir_Tela(_Espera_Circular, Tela_Raiz, Tela_Em_Si, True)
        _Tela_Pai.Tela_Pai.Controlador_Produtos.Controlador_Lotes.Pesquisar(Buscar.Text, Ordem_Prod_Serv)
    End Sub
    Private Sub B_Gravar_Filtros_Click() Handles B_Gravar_Filtros.Click
        Try
            _Tela_Pai.Tela_Pai.Controlador_Produtos.Controlador_Lotes.Controlador_Filtro_Lote.Gravar_Lista()
        Catch ex As Exception
            Exibir(Tela_Raiz, Tela_Em_Si, "Erro", _
                   "Houve o erro abaixo ao gravar os filtros da tela de busca." & vbNewLine & vbNewLine & _
                   ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing,
                   B_Gravar, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub
    Private Sub B_Limpar_Filtros_Click() Handles B_Limpar_Filtros.Click
        _Tela_Pai.Tela_Pai.Controlador_Produtos.Controlador_Lotes.Controlador_Filtro_Lote.Limpar_Propriedades()
    End Sub
    Private Sub M_Estoque_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles M_Estoque.KeyDown,
        M_Filial.KeyDown, M_Validade.KeyDown
        ' Tab from any of the three menus moves focus to Buscar. Every other key is released by
        ' resetting Handled, so default handling continues.
        e.Handled = True
        Select Case e.Key
            Case Input.Key.Tab : Buscar.Focus()
            Case Else : e.Handled = False
        End Select
    End Sub
    Private Sub M_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles _
        M_Estoque.SubmenuClosed, M_Validade.SubmenuClosed
        Buscar.Reseta_7_Segundos()
    End Sub
    Private Sub UC_ProdServ_Cadastrais_Lote_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The static flag limits setup to the first Loaded event. WPF raises Loaded again when the
        ' control is re-added to the visual tree, and a second run would replace the dirty checker
        ' and repeat the search.
        Static _carregamento_completo As Boolean
        If _carregamento_completo Then Exit Sub
        _carregamento_completo = True
        _DChecker = New S9_DirtyChecker.DirtyChecker
        _DChecker.Verificar_ItemsSourceChanged = False
        _DChecker.Container = Tela_Raiz
        _DChecker.Start()
        Buscar.Focus()
        Buscar_Clicou_Lupa()
    End Sub
    Private Sub UC_ProdServ_Cadastrais_Lote_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyDown
        e.Handled = True
        Select Case e.Key
            Case Input.Key.F1 : S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            ' In a single-line If, both statements after Then are conditional. F2 therefore saves
            ' only while B_Gravar is enabled, meaning only while changes exist.
            Case Input.Key.F2 : If B_Gravar.IsEnabled Then B_Gravar.Focus() : B_Gravar.Gravar()
            Case Input.Key.F3 : If Buscar.IsEnabled Then Buscar.Focus()
            Case Input.Key.Escape : If B_Voltar.IsEnabled Then B_Voltar_Click()
            Case Else : e.Handled = False
        End Select
    End Sub
    Private Sub Filial_Busca_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Filial_Busca.Clicou_Lupa
        Dim Margem_Detalhes As New Windows.Thickness
        Tela_Pai.Tela_Pai.Controlador_Produtos.Controlador_Lotes.Controlador_Filtro_Lote.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Buscar,,
             Filial_Busca.Text,,,,,,, Margem_Detalhes, Buscar)
    End Sub
    Private Sub M_Filial_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Filial.SubmenuClosed
        ' Writes Filial_Busca's text to its bound source as soon as the submenu closes, without
        ' waiting for the binding's normal update trigger.
        Filial_Busca.GetBindingExpression(TextBox.TextProperty).UpdateSource()
    End Sub
    Private Sub Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs)
        e.Handled = True
        ' An error is shown, but the wait screen is still hidden below, so a failed search does
        ' not leave the screen blocked.
        If e.Exception IsNot Nothing Then
            Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Nothing,
                   Sub() Me.MoveFocus(New Input.TraversalRequest(Input.FocusNavigationDirection.Next)), "", TextAlignment.Center, False, True, False)
        End If
        ' Without a wait screen there is nothing to hide, for example when the completion comes
        ' from a search not started by Buscar_Clicou_Lupa.
        If _Espera_Circular Is Nothing Then Exit Sub
        Ocultar_Tela(_Espera_Circular, 300, 0, True, Sub() Buscar.Focus(), False, Nothing)
        ' The field is cleared so a later completion does not try to hide the same wait screen
        ' again.
        _Espera_Circular = Nothing
    End Sub

End Class
