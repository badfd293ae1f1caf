' Edits a movement line's export data (the Local, UF and Local_Despacho values) and its item data
' through two user controls taken from Slider_Menu. On first load it records the starting values
' and starts a DirtyChecker over Grid_Conteudo, whose dirty state turns B_Gravar on or off. A
' successful save calls Gravar_Linha, takes the saved values as the new starting point and
' restarts the tracking. B_Voltar puts the recorded values back if anything changed, then hides
' the screen and raises Fechou_Tela. F2 and Escape run the same save and back actions.
#Region " Imports "

Imports System.Windows
Imports System.Windows.Input
Imports S9_Ambiente.Enumerador.Movimento
Imports S9_DirtyChecker
Imports S9_Funcoes.Modulo_Animacoes

#End Region

Partial Public Class Tela_Informacoes_Exportacao

#Region " Variaveis Locais "

    ''' <summary>
    ''' Declared WithEvents so the DirtyChanged handler is wired. It is created only in the Loaded
    ''' handler, so the save and back handlers rely on Loaded having run first.
    ''' </summary>
    Dim WithEvents _DChecker As DirtyChecker

    Dim _Local_Original As String
    Dim _Local_Despacho_Original As String
    Dim _UF_Original As String
    Dim _Controlador_Itens_Original As S9_Classes.Classe_Movimento_Item

    Private _Controlador_Movimento As S9_Classes.Classe_Movimento

    Private _UC_Informacoes_Exportacao_Geral As UC_Informacoes_Exportacao_Geral
    Private _UC_Informacoes_Exportacao_Por_Item As ExportItemInfoControl

#End Region

#Region " Eventos "

    Public Event Fechou_Tela()

#End Region

#Region " Construtores "

    Public ReadOnly Property Controlador_Movimento() As S9_Classes.Classe_Movimento
        Get
            Return _Controlador_Movimento
        End Get
    End Property

    Public Sub New(ByVal Controlador As S9_Classes.Classe_Movimento)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adiciona qualquer inicialização após a a chamada ao InitializeComponent().

        _Controlador_Movimento = Controlador
        Me.DataContext = Controlador

        ' The Loaded and save handlers read fields of these controls directly, so both must be
        ' found here.
        _UC_Informacoes_Exportacao_Geral = Slider_Menu.Retorna_UserControl(Of UC_Informacoes_Exportacao_Geral)()
        _UC_Informacoes_Exportacao_Por_Item = Slider_Menu.Retorna_UserControl(Of ExportItemInfoControl)()

    End Sub

#End Region

#Region " Funçoes e Sub-Rotinas "

    Private Sub _DChecker_DirtyChanged(ByVal sender As DependencyObject, ByVal e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' Saving is possible only while unsaved changes exist.
        B_Gravar.IsEnabled = e.Dirty

    End Sub

    Private Sub B_Ajuda_Informacoes_Exportacao_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Informacoes_Exportacao.MouseUp
        ' Static keeps the popup between clicks. A new one is made only when none exists or the
        ' last one is closed, so repeated clicks never stack popups.
        Static Ajuda_Informacoes_Exportacao As Ajuda_Informacoes_Exportacao

        If Ajuda_Informacoes_Exportacao Is Nothing OrElse Ajuda_Informacoes_Exportacao.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            Ajuda_Informacoes_Exportacao = New Ajuda_Informacoes_Exportacao
            Ajuda_Informacoes_Exportacao.Mostrar(Me, B_Ajuda_Informacoes_Exportacao)
        End If
    End Sub

    Private Sub UC_Movimento_Informacoes_Exportacao_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' The event is marked handled up front. Case Else clears the flag so that any other key
        ' carries on to other handlers.
        e.Handled = True

        Select Case e.Key
            Case Key.F2
                If B_Gravar.IsEnabled Then
                    B_Gravar.Gravar()
                End If
            Case Key.Escape
                If B_Voltar.IsEnabled Then
                    B_Voltar_Click()
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        B_Gravar.Focus()
        ' After validation, focus goes to B_Voltar.
        e.Objeto_Foco = B_Voltar

        Try
            _Controlador_Movimento.Gravar_Linha()
            e.Ocorreu_Erro = False

            ' The saved values become the restore point for Voltar, only once Gravar_Linha has
            ' succeeded; after a failed save Voltar still restores the values from before.
            _Local_Original = _UC_Informacoes_Exportacao_Geral.Local.Text
            _UF_Original = _UC_Informacoes_Exportacao_Geral.Estado.SelectedValue
            _Local_Despacho_Original = _UC_Informacoes_Exportacao_Geral.Local_Despacho.Text

            _Controlador_Itens_Original = _Controlador_Movimento.Controlador_Itens

            ' Restarting makes the just-saved values the clean baseline, which raises DirtyChanged
            ' and turns B_Gravar off again.
            _DChecker.Start()
            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.MOVIMENTOS, If(_Controlador_Movimento.Entrada_Saida_Enum = Tipo_Movimento.ENTRADA, S9_Classe_Dados.Util.Log.Enum.Telas.Movimentos_Entradas, S9_Classe_Dados.Util.Log.Enum.Telas.Movimentos_Saidas), S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Nenhum, "Gravou Informações de Exportação. Seq.: " & _Controlador_Movimento.Linha.Sequencia & " Tipo Operação:" & _Controlador_Movimento.Linha.Tipo_Operacao)
        Catch ex As Exception
            ' The recorded values and the dirty state are left as they were, so the user can retry
            ' the save or go back to the earlier values.
            e.Ocorreu_Erro = True
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Erro",
                      ex.Message, , , , ,
                      S9_Funcoes.Tamanhos_Dialogo_Modal.P, , B_Gravar)
        End Try
    End Sub

    Private Sub UC_Movimento_Informacoes_Exportacao_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Static Carregou As Boolean

        ' Loaded can fire again when the window is shown again. This guard runs the setup once per
        ' instance, so later loads do not overwrite the recorded values.
        If Carregou Then Exit Sub
        Carregou = True

        _DChecker = New DirtyChecker
        ' The pages' fields, which Grid_Host (the buttons) does not hold.
        _DChecker.Container = Grid_Conteudo
        _DChecker.Start()

        ' The starting point is read from the model's Linha. Once a save succeeds, it is read from
        ' the controls instead.
        _Local_Original = _Controlador_Movimento.Linha.Local_Exportacao
        _UF_Original = _Controlador_Movimento.Linha.UF_Exportacao
        _Local_Despacho_Original = _Controlador_Movimento.Linha.Local_Despacho
        _Controlador_Itens_Original = _Controlador_Movimento.Controlador_Itens

        _UC_Informacoes_Exportacao_Geral.Local_Despacho.Focus()
        _UC_Informacoes_Exportacao_Geral.Local_Despacho.SelectionLength = 0

    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' Dirty state is captured before the confirmation prompt, so the restore decision reflects
        ' the changes that existed when Voltar was pressed.
        Dim ExistiuAlteracao As Boolean = _DChecker.IsDirty

        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then Exit Sub
        ' If the user declines, the method exits and the screen stays open. Values are restored
        ' only when something had changed, and the items are restored by copying data from the
        ' recorded object.
        If ExistiuAlteracao Then _Controlador_Movimento.Linha.Local_Exportacao = _Local_Original
        If ExistiuAlteracao Then _Controlador_Movimento.Linha.UF_Exportacao = _UF_Original
        If ExistiuAlteracao Then _Controlador_Movimento.Linha.Local_Despacho = _Local_Despacho_Original
        If ExistiuAlteracao Then JaltaRio_Funcoes.Objetos.Transfere_Dados(Of S9_Classes.Classe_Movimento_Item, S9_Classes.Classe_Movimento_Item)(_Controlador_Itens_Original, _Controlador_Movimento.Controlador_Itens)

        ' Fechou_Tela is raised from the callback passed to Ocultar_Tela, not directly by this
        ' handler.
        Ocultar_Tela(Me, 300, 0, True, Sub()
                                           RaiseEvent Fechou_Tela()
                                       End Sub)

    End Sub

#End Region

End Class
