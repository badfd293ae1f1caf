' A WPF user control that edits one DI addition line of the item bound as its DataContext and
' saves it through that item's addition controller. A dirty checker, started on first load,
' enables Confirm only while there are unsaved changes, and Back asks before discarding them. When
' saving fails validation, the error is shown on the field it names and focus returns to that
' field. Both closing paths start a fresh line on the controller before the hide animation raises
' Fechou_Tela.
Imports S9_Classes
Imports System.Windows.Media.Animation
Imports System.Data.SqlClient
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Funcoes.Mensagens
Imports S9_Funcoes.Funcoes
Imports S9_Excecao.Excecoes
Imports S9_Funcoes
Imports JaltaRio_Funcoes


Partial Public Class Tela_Movimento_Verificar_Imposto_DI_Adicao
    Inherits UserControl
    Public Event Fechou_Tela()
    ''' <summary>
    ''' Created in the Loaded handler, so it stays Nothing until the control has loaded once.
    ''' </summary>
    Private WithEvents _DChecker As S9_DirtyChecker.DirtyChecker

    Private _Tela_Pai As ImportarXmlProdutoGeralControl


    ''' <summary>
    ''' Returns the DataContext as the item whose DI addition controller this screen reads and
    ''' writes.
    ''' </summary>
    ReadOnly Property Controlador_Item() As Movimento_Item
        Get
            Return DataContext
        End Get
    End Property

    ReadOnly Property Tela_Pai() As ImportarXmlProdutoGeralControl
        Get
            ' Searches the visual tree only while the cached value is Nothing, then reuses the
            ' found parent.
            If _Tela_Pai Is Nothing Then _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of ImportarXmlProdutoGeralControl)(Me)
            Return _Tela_Pai
        End Get
    End Property

    Public Sub New()

        InitializeComponent()

    End Sub

    Private Sub Tela_Movimento_Verificar_Imposto_DI_Adicao_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Leaves the key unhandled so it keeps routing to other handlers.
        e.Handled = False

        Select Case e.Key

            Case Key.F2

                ' F2 and Escape act only when their buttons are enabled, so shortcuts follow the
                ' same dirty-state rule as the buttons.
                If B_Confirmar.IsEnabled Then B_Confirmar_Click()

            Case Key.Escape

                If B_Voltar.IsEnabled Then B_Voltar_Click()

        End Select

    End Sub

    '----------- BOTÕES DE AÇÃO ------------
    Private Sub B_Confirmar_Click() Handles B_Confirmar.Click

        ' Focusing the button moves focus off the field being edited before Gravar_Linha runs.
        B_Confirmar.Focus()

        Try


            Controlador_Item.Controlador_Prod_Serv_DI.Controlador_Prod_Serv_DI_Adicao.Gravar_Linha()

            'Se Gravou, resetar todos os controles filhos:
            Fechar()

        Catch ex As Validacao.Campo_Obrigatorio_Branco

            ' Fallback target when the field name matches no case, so focus returns to Confirm.
            Dim ctrl As UIElement = B_Confirmar

            Select Case ex.Nome_Campo

                Case "Número"
                    ctrl = Text_Numero_Adicao
                    Text_Numero_Adicao.Mensagem_Erro = ex.Message

                Case "Sequencial do Item"
                    ctrl = Texto_Numero_Seq
                    Texto_Numero_Seq.Mensagem_Erro = ex.Message

                Case "Fabricante"
                    ctrl = Busca_Fabricante
                    Busca_Fabricante.Mensagem_Erro = ex.Message

                Case "Drawback"
                    ctrl = Text_Drawback
                    Text_Drawback.Mensagem_Erro = ex.Message

            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, sender:=ctrl)


        Catch ex As Exception

            Dialogo.Exibir_Erro(ex, Tela_Raiz, Tela_Em_Si, Retorno_Foco:=B_Confirmar)

        End Try

    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        B_Voltar.Focus()

        ' Returns without closing when the user declines to discard unsaved changes.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Voltar, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then Exit Sub
        Fechar()

    End Sub

    Private Sub _DChecker_DirtyChanged(sender As System.Windows.DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Confirmar.IsEnabled = _DChecker.IsDirty
    End Sub

    '----------- METODOS GERAIS ------------
    Private Sub Tela_Movimento_Verificar_Imposto_DI_Adicao_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Static local in an instance method, so it is kept per control and stops Loaded from
        ' creating a second checker when it fires again.
        Static Ja_Carregou As Boolean = False
        If Ja_Carregou Then Exit Sub
        Ja_Carregou = True
        _DChecker = New S9_DirtyChecker.DirtyChecker()
        _DChecker.Container = Tela_Em_Si : _DChecker.Start()
        Me.Text_Numero_Adicao.Focus()
    End Sub
    Private Sub Fechar()

        ' Runs on both save and cancel, so the next opening starts from a new line.
        Controlador_Item.Controlador_Prod_Serv_DI.Controlador_Prod_Serv_DI_Adicao.Nova_Linha()
        ' Fechou_Tela is raised from the completion callback, after the control is hidden.
        Ocultar_Tela(Me, , 0, , Sub() RaiseEvent Fechou_Tela())

    End Sub

    '---------- CONTROLES COMPLEMENTARES --------------------

    Private Sub Busca_Fabricante_Clicou_Lupa(sender As System.Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Fabricante.Clicou_Lupa

        Controlador_Item.Controlador_Prod_Serv_DI.Controlador_Prod_Serv_DI_Adicao.Detalhe_Fabricante.Selecionar(Tela_Raiz, Tela_Em_Si, "Fabricantes - Busca", Text_Desconto, , , , , , , , , , Busca_Fabricante)

    End Sub

    Private Sub Text_Numero_Adicao_PreviewTextInput(sender As System.Object, e As System.Windows.Input.TextCompositionEventArgs) Handles Text_Numero_Adicao.PreviewTextInput

        ' CChar takes the first typed character, and input is blocked whenever the integer-key
        ' helper rejects it.
        If Verifica_Tecla_Integer(CChar(e.Text)) = "" Then e.Handled = True

    End Sub

    Private Sub Texto_Numero_Seq_PreviewTextInput(sender As System.Object, e As System.Windows.Input.TextCompositionEventArgs) Handles Texto_Numero_Seq.PreviewTextInput

        If Verifica_Tecla_Integer(CChar(e.Text)) = "" Then e.Handled = True

    End Sub

    Private Sub B_Adicionar_Fabricante_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles B_Adicionar_Fabricante.Click

        ' Uses the parent screen's Tela_Raiz and Tela_Em_Si, while the lupa search uses this
        ' control's own.
        Controlador_Item.Controlador_Prod_Serv_DI.Controlador_Prod_Serv_DI_Adicao.Detalhe_Fabricante.Cadastro_Basico(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, New S9_Utilitarios_Dados.UC_Cadastro_Basico_Inativo, "Fabricantes", Text_Desconto)

    End Sub

End Class
