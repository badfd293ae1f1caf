' Edits the e-mail settings of one collection step through a WPF user control bound to the
' settings controller passed to its constructor. A dirty checker watches Tela_Em_Si and enables
' the save button only while edits are pending. Saving validates through the controller, hides the
' control with an animation and makes the parent step screen recheck its modified state. Going
' back asks before discarding edits, then restores the step to its original values. F2 and Escape
' trigger save and back.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Excecao.Excecoes
Imports S9_Funcoes
Imports S9_Funcoes.Extensao_XAML
Imports S9_Classes

Public Class UC_Configuracao_Email
    Inherits UserControl

    ''' <summary>
    ''' Declared WithEvents so its DirtyChanged event can drive the save button's enabled state.
    ''' </summary>
    Private WithEvents _DChecker As S9_DirtyChecker.DirtyChecker
    Private Property _Controlador As Classe_Configuracoes_Individuais_Cobranca

    Property Botao_Retorna_Foco As Button

    Private Ajd_Popup_Tipo_Passo_Cobranca As Ajuda_Passo_Email
    Private _Tela_Pai As Tela_Passos_De_Cobranca
    ''' <summary>
    ''' Looked up on first access and cached; it is read only from event handlers, after the control
    ''' is already in the visual tree.
    ''' </summary>
    Private ReadOnly Property Tela_Pai As Tela_Passos_De_Cobranca
        Get
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Passos_De_Cobranca)(Me)
            End If
            Return _Tela_Pai
        End Get
    End Property

    Public Sub New(Controlador As Classe_Configuracoes_Individuais_Cobranca)
        Me.InitializeComponent()

        _Controlador = Controlador
        Me.DataContext = _Controlador

        _DChecker = New S9_DirtyChecker.DirtyChecker
        _DChecker.Container = Tela_Em_Si
        _DChecker.Start()
    End Sub

    Private Sub B_Novo_Layout_Email_Click() Handles B_Novo_Layout_Email.Click
        Dim Tela_Layout As New Tela_Configuracao_Layout_Email
        ' An order of 0 means no layout is linked yet, so the editor opens with id 0. On save, the
        ' new layout is stored in the parent's parameter and applied. Otherwise, the layout with
        ' that order is edited, and saving only makes the parent recheck its modified state.
        If _Controlador.Passo.Ordem_Layout_Email = 0 Then
            Tela_Layout.Exibir_Sem_Tela_Busca(Tela_Pai.Tela_Raiz, Tela_Em_Si, True, , , , Ambiente.Estilo_Borda_Fundo_Modulos.Telas)
            Tela_Layout.Editar_Layout(Enumerador.Tipo_Tela_Email.Cobranca, 0)

            ' Each click creates a new editor, so these handlers do not pile up on one instance.
            AddHandler Tela_Layout.B_Voltar.Click, Sub()
                                                       Me.Focus()
                                                   End Sub

            AddHandler Tela_Layout.Gravar_Layout, Sub()
                                                      Tela_Pai.Controlador.Parametro.Layout_Email_Passo = Tela_Layout.Controlador
                                                      Tela_Pai.Controlador.Parametro.Efetuar_Alteracoes()
                                                  End Sub

        Else
            Tela_Layout.Exibir_Sem_Tela_Busca(Tela_Pai.Tela_Raiz, Tela_Em_Si, False, False, , , Ambiente.Estilo_Borda_Fundo_Modulos.Modulo)
            Tela_Layout.Editar_Layout(Enumerador.Tipo_Tela_Email.Cobranca, _Controlador.Passo.Ordem_Layout_Email)

            AddHandler Tela_Layout.B_Voltar.Click, Sub()
                                                       Me.Focus()
                                                   End Sub

            AddHandler Tela_Layout.Gravar_Layout, Sub()
                                                      Tela_Pai.Controlador.Verifica_Modificado()
                                                  End Sub
        End If

        AddHandler Tela_Layout.Fechou_Tela, Sub()
                                                Me.Combo_Config_Layout.Focus()
                                            End Sub
    End Sub

    Private Sub B_Voltar_Efetuado_Click() Handles B_Voltar_Efetuado.Click
        ' Returns without changing anything when the user declines to discard pending edits.
        If _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Efetuado, "Existem alterações não gravadas. Deseja sair assim mesmo?") = False Then Exit Sub

        ' The step is restored before hiding, so discarded edits do not stay in the bound data.
        _Controlador.Retorna_Passo_Para_Original()
        Modulo_Animacoes.Ocultar_Tela(Me, 300, , , Sub()
                                                       If Botao_Retorna_Foco IsNot Nothing Then
                                                           Botao_Retorna_Foco.Focus()
                                                       End If
                                                   End Sub)

    End Sub

    Private Sub UC_Configuracao_Somente_Descricao_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' Marked handled up front and reset in Case Else, so that only F2 and Escape are consumed.
        e.Handled = True
        Select Case e.Key
            Case Key.F2 'Gravar
                If B_Gravar_Efetuado.IsEnabled = True Then
                    ' The handler does not use its arguments, so Nothing is passed for both.
                    B_Gravar_Efetuado_Click(Nothing, Nothing)
                End If

            Case Key.Escape 'Voltar
                If B_Voltar_Efetuado.IsEnabled = True Then
                    B_Voltar_Efetuado_Click()
                End If

            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub UC_Configuracao_Somente_Descricao_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Me.Combo_Config_Layout.Focus()
    End Sub

    Private Sub B_Gravar_Efetuado_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar_Efetuado.Click
        ' The save button stays the focus target unless the error names a known field.
        Dim Controle_Foco As Object = B_Gravar_Efetuado
        Try
            ' Throws on invalid data, which skips both the hide animation and the parent's
            ' modification check.
            _Controlador.Valida_Dados()
            Modulo_Animacoes.Ocultar_Tela(Me, 300, , , Sub()
                                                           Tela_Pai.Setar_Foco_Apos_Concluir_Configuracoes()
                                                       End Sub)
            Tela_Pai.Controlador.Verifica_Modificado()
        Catch ex As Validacao.Campo_Obrigatorio_Branco
            ' Maps the reported field name to its input. For example, "Dias Atraso" sends focus
            ' and the error text to Dias_Atraso, while unknown names leave focus on the save
            ' button.
            Select Case ex.Nome_Campo
                Case "Layout de E-mail"
                    Controle_Foco = Combo_Config_Layout
                Case "Dias Atraso"
                    Controle_Foco = Dias_Atraso
                Case "Descrição"
                    Controle_Foco = Descricao
            End Select

            ' Late-bound through Object, so whichever control was chosen must expose
            ' Mensagem_Erro.
            Controle_Foco.Mensagem_Erro = ex.Message
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, , Tamanhos_Dialogo_Modal.Pequeno, , Controle_Foco)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, , Tamanhos_Dialogo_Modal.Pequeno, , Controle_Foco)
        End Try
    End Sub

    Private Sub _DChecker_DirtyChanged(sender As Object, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        Me.B_Gravar_Efetuado.IsEnabled = e.Dirty
    End Sub

    Private Sub B_Ajuda_Tipo_Passo_Cobranca_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Tipo_Passo_Cobranca.MouseDown
        ' Keeps a single help popup. A new one is created only when none exists or the previous
        ' one has closed.
        If Ajd_Popup_Tipo_Passo_Cobranca Is Nothing OrElse Ajd_Popup_Tipo_Passo_Cobranca.Situacao = JaltaRioPopup_Situacao.Fechado Then
            Ajd_Popup_Tipo_Passo_Cobranca = New Ajuda_Passo_Email
            Ajd_Popup_Tipo_Passo_Cobranca.Mostrar(Me, B_Ajuda_Tipo_Passo_Cobranca)
        End If
    End Sub
End Class
