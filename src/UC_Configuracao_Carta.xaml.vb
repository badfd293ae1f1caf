' A WPF user control for editing the letter settings of a collection step, bound to the controller
' given to its constructor. A dirty checker watches the control's content and enables the save
' button only while it reports changes. Saving runs the controller's validation, hides the control
' and asks the parent screen to recheck its modified state. Going back asks for confirmation when
' there are unsaved edits, calls the controller's Retorna_Passo_Para_Original and then refocuses a
' caller-supplied button. F2 and Escape act as save and back, and help popups are created on
' demand and reused while open.
Imports S9_Classes
Imports S9_Telas.Tela_Passos_De_Cobranca
Imports S9_Funcoes
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Email
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Partial Public Class UC_Configuracao_Carta
    Inherits UserControl

    ''' <summary>
    ''' Watches Tela_Em_Si from construction onward; its DirtyChanged event is the only place that
    ''' toggles the save button.
    ''' </summary>
    Private WithEvents _DChecker As S9_DirtyChecker.DirtyChecker
    Private _Controlador As Classe_Configuracoes_Individuais_Cobranca
    Private _Botao_Retorna_Foco As Button
    Private _Tela_Pai As Tela_Passos_De_Cobranca

    Public Property Controlador As Classe_Configuracoes_Individuais_Cobranca
        Get
            Return _Controlador
        End Get
        Set(value As Classe_Configuracoes_Individuais_Cobranca)
            _Controlador = value
        End Set
    End Property

    Public Property Botao_Retorna_Foco As Button
        Get
            Return _Botao_Retorna_Foco
        End Get
        Set(value As Button)
            _Botao_Retorna_Foco = value
        End Set
    End Property

    ''' <summary>
    ''' Found lazily by walking up the visual tree and cached; while the control is not yet inside a
    ''' Tela_Passos_De_Cobranca the lookup yields Nothing and is retried on the next access.
    ''' </summary>
    Private ReadOnly Property Tela_Pai As Tela_Passos_De_Cobranca
        Get
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Passos_De_Cobranca)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
    End Property

    Public Sub New(Controlador As Classe_Configuracoes_Individuais_Cobranca)
        InitializeComponent()

        _Controlador = Controlador
        ' XAML bindings on this control read and write the controller directly.
        Me.DataContext = _Controlador

        _DChecker = New S9_DirtyChecker.DirtyChecker
        _DChecker.Container = Tela_Em_Si
        ' Started only after the container and data context are set.
        _DChecker.Start()
    End Sub

    Private Sub B_Voltar_Efetuado_Click() Handles B_Voltar_Efetuado.Click
        ' Declining the confirmation leaves the controller and the control untouched.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Efetuado, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
            Exit Sub
        End If

        _Controlador.Retorna_Passo_Para_Original()

        ' Hides over 300 ms and, when done, returns focus to Botao_Retorna_Foco if one was
        ' assigned.
        Ocultar_Tela(Me, 300, 0, True,
                         Sub()
                             If Botao_Retorna_Foco IsNot Nothing Then
                                 Botao_Retorna_Foco.Focus()
                             End If
                         End Sub, False, Nothing)
    End Sub

    Private Sub UC_Configuracao_Somente_Descricao_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front; Case Else clears it so other keys keep routing normally.
        e.Handled = True

        Select Case e.Key
            Case Key.F2 'Gravar
                ' The enabled state mirrors the dirty flag, so F2 does nothing when there are no
                ' changes.
                If B_Gravar_Efetuado.IsEnabled Then
                    B_Gravar_Efetuado_Click(Nothing, Nothing)
                End If

            Case Key.Escape 'Cancelar
                If B_Voltar_Efetuado.IsEnabled Then
                    B_Voltar_Efetuado_Click()
                End If

            Case Else
                e.Handled = False

        End Select
    End Sub

    Private Sub UC_Configuracao_Somente_Descricao_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Titulo.Focus()
    End Sub

    Private Sub B_Gravar_Efetuado_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar_Efetuado.Click
        Dim Controle As Object = B_Gravar_Efetuado

#If Not SilverlightApp Then
        ' Without the corporate permission, saving shows the standard message and stops before any
        ' validation.
        If Not S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate Then
            Dim msg As String = S9_Ambiente.Ambiente.Sistema.Mensagem_Padrao_Para_Corporate
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", msg, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Controle, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If
#End If

        Try
            ' Validation reports problems by throwing; hiding and the parent's modified check run
            ' only if it returns normally.
            _Controlador.Valida_Dados()

            Ocultar_Tela(Me, 300, 0, True,
                             Sub()
                                 Tela_Pai.Setar_Foco_Apos_Concluir_Configuracoes()
                             End Sub, False, Nothing)


            Tela_Pai.Controlador.Verifica_Modificado()

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Maps the failing field name to its input, so the error text and dialog focus go to
            ' that field instead of the save button.
            Select Case ex.Nome_Campo
                Case "Dias Atraso"
                    Controle = Dias_Atraso
                Case "Descrição"
                    Controle = Descricao
            End Select
            ' Late-bound through Object, so the property is resolved on whichever control was
            ' chosen.
            Controle.Mensagem_Erro = ex.Message
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Controle, Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As Exception
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Controle, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub
    Private Sub _DChecker_DirtyChanged(sender As Object, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' Save becomes available only while the dirty checker reports unsaved changes.
        B_Gravar_Efetuado.IsEnabled = e.Dirty
    End Sub
    Private Sub B_Ajuda_Margem_Superior_MouseUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Margem_Superior.MouseUp
        ' Static keeps the popup across clicks; a new one is built only when none exists or the
        ' last was closed, so repeated clicks do not stack popups.
        Static _Tela_Ajuda_Margem_Superior As Ajuda_Margem_Superior_Cobranca

        If _Tela_Ajuda_Margem_Superior Is Nothing OrElse _Tela_Ajuda_Margem_Superior.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            _Tela_Ajuda_Margem_Superior = New Ajuda_Margem_Superior_Cobranca
            _Tela_Ajuda_Margem_Superior.Mostrar(Me, B_Ajuda_Margem_Superior, Nothing)
        Else
            'Tela já está aberta
        End If
    End Sub

    Private Sub B_Ajuda_Tipo_Passo_Cobranca_MouseDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Tipo_Passo_Cobranca.MouseDown
        Static _Tela_Ajuda_Passo_Carta_Registrada As Ajuda_Passo_Carta_Registrada
        Static _Tela_Ajuda_Passo_Carta_Informal As Ajuda_Passo_Carta_Informal

        ' Tipo_Passo "I" selects the informal-letter help; any other value shows the
        ' registered-letter help.
        If _Controlador.Passo.Tipo_Passo = "I" Then
            If _Tela_Ajuda_Passo_Carta_Informal Is Nothing OrElse _Tela_Ajuda_Passo_Carta_Informal.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
                _Tela_Ajuda_Passo_Carta_Informal = New Ajuda_Passo_Carta_Informal
                _Tela_Ajuda_Passo_Carta_Informal.Mostrar(Me, B_Ajuda_Tipo_Passo_Cobranca, Nothing)
            Else
                'Tela já está aberta
            End If
        Else
            If _Tela_Ajuda_Passo_Carta_Registrada Is Nothing OrElse _Tela_Ajuda_Passo_Carta_Registrada.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
                _Tela_Ajuda_Passo_Carta_Registrada = New Ajuda_Passo_Carta_Registrada
                _Tela_Ajuda_Passo_Carta_Registrada.Mostrar(Me, B_Ajuda_Tipo_Passo_Cobranca, Nothing)
            Else
                'Tela já está aberta
            End If
        End If
    End Sub

    Private Sub B_Maximizar_Text_Click(sender As Object, e As RoutedEventArgs) Handles B_Maximizar_Text.Click
        ' The maximized editor starts from the step's current letter text and keeps this control
        ' as its parent.
        Dim _Tela As New UC_Configuracao_Carta_Texto_Maximizado(_Controlador.Passo.Mensagem_Carta)
        _Tela.Tela_Pai = Me

        Exibir_Tela(_Tela, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

End Class
