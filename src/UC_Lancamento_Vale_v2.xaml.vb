' Lets the user enter one vale line inside a parent DockableScreen2, whose Controlador clears,
' creates and validates the line. A DirtyChecker watches Grid_Conteudo and enables the save button
' only while there are unsaved changes. F2 saves, F5 starts a new line and Escape closes.
' Confirmou is raised once validation passes. Cancelou is raised after the controller clears its
' fields.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls

Partial Public Class UC_Lancamento_Vale_v2

    ''' <summary>
    ''' WithEvents lets _DChecker_DirtyChanged handle its DirtyChanged event.
    ''' </summary>
    Private WithEvents _DChecker As New S9_DirtyChecker.DirtyChecker
    Public Event Confirmou()
    Public Event Cancelou()
    Private _Tela_Pai As DockableScreen2
    Private ReadOnly Property Tela_Pai As DockableScreen2
        Get
            ' The parent is searched for in the visual tree once and then cached. If the search
            ' returns Nothing, the search runs again on the next access.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of DockableScreen2)(Me)
            End If
            Return _Tela_Pai
        End Get
    End Property

    Public Sub New()
        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        _DChecker.Container = Grid_Conteudo
        ' Container is assigned before Start, so the checker knows which grid to watch.
        _DChecker.Start()
    End Sub

    Private Sub Fechar_Tela()
        Tela_Pai.Controlador.Limpar_Campos()
        RaiseEvent Cancelou()
    End Sub

    Private Sub UC_Lancamento_Vale_Loaded() Handles Me.Loaded
        'Coloco este WHEN para evitar que mais de uma vez seja chamado o FOCUS

        Static primeiro_load As Boolean = False

        ' A Static local in an instance method lives with the instance, so only the first Loaded
        ' event sets focus.
        If primeiro_load = True Then
            Return
        End If

        primeiro_load = True

        Adic_Ret_Valor.Focus()

    End Sub

    Private Sub UC_Lancamento_Vale_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        Select Case e.Key
            Case Key.F2
                e.Handled = True
                ' F2 saves only while the button is enabled, that is, while there are changes.
                If B_Gravar_Efetuado.IsEnabled Then
                    B_Gravar_Efetuado.Gravar()
                End If
            Case Key.F5
                e.Handled = True
                ' KeyEventArgs derives from RoutedEventArgs, so it can be passed to the click
                ' handler.
                B_Novo_Efetuado_Click(sender, e)
            Case Key.Escape
                e.Handled = True
                Fechar_Tela()
        End Select

    End Sub

    Private Sub B_Novo_Efetuado_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Novo_Efetuado.Click

        ' Returns early when the user declines to discard unsaved changes.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Efetuado, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then
            Return
        End If

        ' Pausing keeps the programmatic reset of the fields from counting as user edits. Start
        ' then runs again, as in the constructor.
        _DChecker.Pausado = True

        Tela_Pai.Controlador.Nova_Linha_Vale()
        JaltaRio_Funcoes.Arvore_Visual.Grava_VisualCount(Me)

        S9_Funcoes.Funcoes.Limpa_Mensagens_Erro(Me)

        _DChecker.Pausado = False
        _DChecker.Start()

        Adic_Ret_Valor.Focus()

    End Sub

    Private Sub _DChecker_DirtyChanged(ByVal sender As System.Windows.DependencyObject, ByVal e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar_Efetuado.IsEnabled = e.Dirty
    End Sub

    'Gravar quando valida
    Private Sub B_Gravar_Efetuado_Valida_Gravacao(ByVal sender As Object, ByVal e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar_Efetuado.Valida_Gravacao
        e.Ocorreu_Erro = True 'Começa dando erro, enquanto nao prova em contrário

        Dim Foco As Object = B_Gravar_Efetuado

        Try
            ' Confirmou is raised only when Validar_Linha returns without throwing.
            Tela_Pai.Controlador.Validar_Linha()
            e.Ocorreu_Erro = False
            RaiseEvent Confirmou()
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True
            ' Maps the missing field's name to its control. An unlisted name leaves focus on the
            ' save button and marks no field.
            Select Case ex.Nome_Campo
                Case "Valor"
                    Foco = Adic_Ret_Valor
                    Adic_Ret_Valor.Mensagem_Erro = ex.Message
                Case "Vencimento"
                    Foco = Data
                    Data.Mensagem_Erro = ex.Message
                Case "Descrição"
                    Foco = Descricao
                    Descricao.Mensagem_Erro = ex.Message
            End Select

            Dim nova_tela = New S9_Funcoes.Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message,,,, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,, Foco)

        Catch ex As Exception
            ' Other errors mark no field and open the dialog without a focus target.
            e.Ocorreu_Erro = True

            Dim nova_tela = New S9_Funcoes.Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message,,,, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno)

        End Try

    End Sub

    Private Sub B_Voltar_Efetuado_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Voltar_Efetuado.Click
        Fechar_Tela()
    End Sub

    Public Sub Cancelou_Pagamento()

        ' Re-enables saving whatever the dirty state is, so the user can retry after a cancelled
        ' payment.
        B_Gravar_Efetuado.IsEnabled = True
        B_Gravar_Efetuado.Focus()

    End Sub

End Class
