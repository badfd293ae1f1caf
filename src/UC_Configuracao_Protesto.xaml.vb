' Lets the user configure a protest step of a collection workflow, bound to a
' Classe_Configuracoes_Individuais_Cobranca controller that is set as the DataContext. A
' DirtyChecker watches the form and enables the save button only while there are unsaved changes.
' Saving validates through the controller, hides the control with an animation and asks the parent
' screen's controller to recheck modification. Going back confirms discarding changes, reverts the
' step and hides the control. F2 and Escape trigger save and back, and the protest field can open
' a search or a basic registration screen.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Utilitarios_Dados
Imports S9_Excecao
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_DirtyChecker
Imports S9_Ambiente

Public Class UC_Configuracao_Protesto
    Inherits UserControl

#Region "Variaveis"
    ''' <summary>
    ''' Raises DirtyChanged, which switches B_Gravar_Efetuado on and off.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker

    Private _Controlador As Classe_Configuracoes_Individuais_Cobranca
    Public Property Controlador() As Classe_Configuracoes_Individuais_Cobranca
        Set(ByVal value As Classe_Configuracoes_Individuais_Cobranca)
            _Controlador = value
        End Set
        Get
            Return _Controlador
        End Get
    End Property

    Public Property Botao_Retorna_Foco As Button

    Private _Tela_Pai As Tela_Passos_De_Cobranca
    ''' <summary>
    ''' Found in the visual tree on first access and cached; while the lookup yields Nothing it is
    ''' retried on every access.
    ''' </summary>
    Private ReadOnly Property Tela_Pai As Tela_Passos_De_Cobranca
        Get
            If _Tela_Pai Is Nothing Then _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Passos_De_Cobranca)(Me, Nothing)
            Return _Tela_Pai
        End Get
    End Property

#End Region

    Public Sub New(ByVal Controlador As Classe_Configuracoes_Individuais_Cobranca)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        Me._Controlador = Controlador
        Me.DataContext = _Controlador

        Me._DChecker = New DirtyChecker
        Me._DChecker.Container = Tela_Em_Si
        ' Started only after Container is assigned, so it watches the Tela_Em_Si content.
        Me._DChecker.Start()

    End Sub

#Region "Funcoes Click"

    Private Sub B_Voltar_Efetuado_Click() Handles B_Voltar_Efetuado.Click
        ' Leaves the control unchanged when the user declines to discard unsaved edits.
        If Not Me._DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar_Efetuado, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub
        ' Restores the step before hiding, so cancelled edits do not reach the parent screen.
        Me._Controlador.Retorna_Passo_Para_Original()
        ' Once the hide animation finishes, focus returns to Botao_Retorna_Foco, if the caller set
        ' one.
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True,
                                      Sub() If Botao_Retorna_Foco IsNot Nothing Then Botao_Retorna_Foco.Focus(), False, Nothing)
    End Sub

#End Region

#Region "Shortcut"

    Private Sub UC_Configuracao_Somente_Descricao_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' Marked handled up front; Case Else clears it so that other keys keep routing normally.
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                ' The IsEnabled check means F2 does nothing while the form is clean.
                If Me.B_Gravar_Efetuado.IsEnabled = True Then Me.B_Gravar_Efetuado_Click(Nothing, Nothing)
            Case Key.Escape
                If Me.B_Voltar_Efetuado.IsEnabled = True Then Me.B_Voltar_Efetuado_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub

#End Region

    Private Sub UC_Configuracao_Somente_Descricao_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Me.Protesto_Busca.Focus()
    End Sub

    Private Sub Protesto_Busca_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Protesto_Busca.Clicou_Lupa
        Dim _Tamanho_Grid As Thickness

        ' Opens the protest search through the controller's Detalhe_Protesto, hosted in the parent
        ' screen's root and content.
        Me._Controlador.Detalhe_Protesto.Selecionar(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Protestos - Busca", Me.Dias_Atraso, Nothing, "", Nothing, Nothing,
                                                    Nothing, "", Nothing, Nothing, _Tamanho_Grid, Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Modal,
                                                    Nothing, 0, True, True, True, "")
    End Sub

#Region "Gravar/Excluir/Buscar"

    Private Sub B_Gravar_Efetuado_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar_Efetuado.Click
        ' The save button is the default target for the error mark, and a blank required field
        ' redirects it to the matching control.
        Dim _Erro As Object = Me.B_Gravar_Efetuado

        Try
            Me._Controlador.Valida_Dados()
            Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True,
                                          Sub() Me.Tela_Pai.Setar_Foco_Apos_Concluir_Configuracoes(), False, Nothing)
            ' Runs right after the hide starts, so the parent screen can refresh its own modified
            ' state.
            Me.Tela_Pai.Controlador.Verifica_Modificado()
        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            If ex.Nome_Campo = "Protesto" Then
                _Erro = Me.Protesto_Busca
            ElseIf ex.Nome_Campo = "Enviar Após" Then
                _Erro = Me.Dias_Atraso
            ElseIf ex.Nome_Campo = "Descrição" Then
                _Erro = Me.Descricao
            End If

            ' Late-bound: whichever control _Erro holds gets the message, then the dialog opens
            ' with that control.
            _Erro.Mensagem_Erro = ex.Message
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, _Erro,
                           Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, _Erro,
                           Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

#End Region

    Private Sub _DChecker_DirtyChanged(sender As Object, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' Ties the save button to the checker's dirty flag.
        Me.B_Gravar_Efetuado.IsEnabled = e.Dirty
    End Sub

#Region "Ajudas"

    Private Sub B_Ajuda_Tipo_Passo_Cobranca_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Tipo_Passo_Cobranca.MouseDown
        ' Static keeps the popup between clicks, and a new one is created only when none exists or
        ' the last one is deactivated.
        Static _Popup_Ajuda_Protesto As Ajuda_Passo_Envio_Protesto
        If _Popup_Ajuda_Protesto Is Nothing OrElse _Popup_Ajuda_Protesto.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Desativado Then
            _Popup_Ajuda_Protesto = New Ajuda_Passo_Envio_Protesto
            _Popup_Ajuda_Protesto.Mostrar(Me, Me.B_Ajuda_Tipo_Passo_Cobranca, Nothing)
        End If
    End Sub

#End Region

    Private Sub B_Cadastro_Protesto_Click() Handles B_Cadastro_Protesto.Click
        ' Opens the basic protest registration with an inactive-item control, anchored to this
        ' button.
        Me._Controlador.Detalhe_Protesto.Cadastro_Basico(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, New UC_Cadastro_Basico_Inativo, "Protestos", Me.B_Cadastro_Protesto,
                                                         25, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, 0)
    End Sub

End Class
