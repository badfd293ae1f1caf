' Edits one export detail line of the Movimento_Item bound as DataContext, using a DirtyChecker
' over Tela_Em_Si to track unsaved edits. B_Gravar is enabled only while the checker reports
' changes. Saving writes the line through the item's export controller, runs its search again and
' restarts the checker. Validation exceptions are matched by field name to the text box that shows
' the message and receives focus from the dialog. Leaving asks whether to discard pending edits,
' then raises Fechou_Tela through the hide callback.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Funcoes
Imports S9_DirtyChecker
Imports S9_Excecao.Excecoes
Imports JaltaRioControls


Public Class UC_Informacoes_Exportacao_Adicionar_Detalhe

    Public Event Fechou_Tela()
    Private WithEvents _DChecker As DirtyChecker

    ''' <summary>
    ''' DataContext is returned as Movimento_Item by implicit conversion, so the control must be
    ''' bound to one before saving.
    ''' </summary>
    Public ReadOnly Property Controlador_Item As Movimento_Item
        Get
            Return DataContext
        End Get
    End Property

    Private Sub UC_Informacoes_Exportacao_Adicionar_Detalhe_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled first and released only in Case Else, so F2 and Escape are
        ' consumed even when their button is disabled.
        e.Handled = True

        Select Case e.Key
            Case Key.F2
                If B_Gravar.IsEnabled Then B_Gravar.Gravar()
            Case Key.Escape
                If B_Voltar.IsEnabled Then B_Voltar_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        'Se tiver algo para Gravar volta a tela para o usuário confirmar o cancelamento
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Voltar) Then Exit Sub

        ' Fechou_Tela is raised from the callback given to Ocultar_Tela rather than directly here.
        Ocultar_Tela(Me, , , , Sub() RaiseEvent Fechou_Tela())
    End Sub

    Private Sub Tela_Movimento_Verificar_Imposto_DI_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire again when the control is re-added to the tree, and this per-instance
        ' static flag stops the checker from being created twice.
        Static Ja_carregou As Boolean = False
        If Ja_carregou Then Exit Sub
        Ja_carregou = True

        _DChecker = New DirtyChecker
        _DChecker.Container = Tela_Em_Si
        _DChecker.Start()

        Text_Drawback.Focus()
    End Sub

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged

        B_Gravar.IsEnabled = _DChecker.IsDirty

    End Sub

    Private Sub B_Gravar_DI_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        B_Gravar.Focus()
        ' An error is assumed until both controller calls succeed, so any exception leaves
        ' Ocorreu_Erro True.
        e.Ocorreu_Erro = True

        Try
            Controlador_Item.Controlador_Prod_Serv_Exportacao.Gravar_Linha()
            Controlador_Item.Controlador_Prod_Serv_Exportacao.Pesquisar()

            e.Ocorreu_Erro = False
            ' After a successful save the checker is started again, as in Loaded.
            _DChecker.Start()

            Me.B_Voltar.Focus()

        Catch ex As Validacao.Campo_Obrigatorio_Branco
            Dim Controle_Foco As Object = Me.B_Gravar 'Se não para para um cotrole, por padrão fica no B_Gravar

            ' Nome_Campo is compared with literal labels, and an unmatched label marks no field.
            Select Case ex.Nome_Campo
                Case "Drawback"
                    Controle_Foco = Text_Drawback
                    Text_Drawback.Mensagem_Erro = ex.Message

                Case "Número"
                    'Numero do Registro de Exportacao fica em branco
                    Controle_Foco = Text_Numero_RE
                    Text_Numero_RE.Mensagem_Erro = ex.Message

                Case "Chave da NF-e"
                    'A Chave da nota que fez a exportacao
                    Controle_Foco = Text_Chave_da_NFe
                    Text_Chave_da_NFe.Mensagem_Erro = ex.Message

                Case "Qtde. Exportada"
                    'A Qtde_Produto_Exportado
                    Controle_Foco = Text_Quantidade
                    Text_Quantidade.Mensagem_Erro = ex.Message

            End Select
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,, , , , Tamanhos_Dialogo_Modal.Media, , Controle_Foco)

        Catch ex As Validacao.Campo_Incorreto
            Dim Controle_Foco As Object = Me.B_Gravar
            ' Only these two fields are checked for incorrect values, and any other leaves focus
            ' on B_Gravar.
            Select Case ex.Nome_Campo
                Case "Número"
                    'Numero do Registro de Exportacao se tiver que ter numero no documento
                    Controle_Foco = Text_Numero_RE
                    Text_Numero_RE.Mensagem_Erro = ex.Message
                Case "Chave da NF-e"
                    'chave da nota de exportacao - 44 dig
                    Controle_Foco = Text_Chave_da_NFe
                    Text_Chave_da_NFe.Mensagem_Erro = ex.Message
            End Select
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,, , , , Tamanhos_Dialogo_Modal.Media, , Controle_Foco)

        Catch ex As Exception
            ' Any other exception is shown as an error without marking a field.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, , , , , Tamanhos_Dialogo_Modal.Media, , Me.B_Gravar)
        End Try

    End Sub

    ''' <summary>
    ''' One handler filters typing for all three text boxes.
    ''' </summary>
    Private Sub Text_Chave_da_NFe_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Text_Chave_da_NFe.PreviewTextInput, Text_Numero_RE.PreviewTextInput, Text_Drawback.PreviewTextInput
        Dim tecla As Char
        ' Assigning e.Text to a Char keeps only its first character.
        tecla = e.Text
        Dim texto_tecla_valida = Funcoes.Verifica_Tecla_Integer(tecla)

        ' Input is blocked when Verifica_Tecla_Integer returns an empty string, so only characters
        ' it accepts reach the box.
        If texto_tecla_valida = "" Then
            e.Handled = True
        End If
    End Sub
End Class
