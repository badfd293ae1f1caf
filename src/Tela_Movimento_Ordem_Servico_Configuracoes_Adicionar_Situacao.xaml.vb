' A WPF user control for adding or editing one service-order status, working on the current row
' and the list held by the parent screen's controller. A dirty checker watches the control's
' fields and enables the save button only while something has changed. Saving, starting a new row
' and leaving all pass through that checker. Saving enforces the rule about the "concluded"
' status, writes the row, mirrors it into the controller's in-memory list, then restarts change
' tracking. Tela_Pai must be set before any button or key handler runs, since every handler
' reaches the controller through it.
Imports System.Windows.Markup
Imports System.ComponentModel
Imports System.Windows.Input
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports S9_Excecao
Imports S9_Excecao.Excecoes.Validacao
Imports S9_DirtyChecker
Imports S9_Funcoes
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util
Imports System.Windows.Media.Animation

Partial Public Class Tela_Movimento_Ordem_Servico_Configuracoes_Adicionar_Situacao
    Inherits System.Windows.Controls.UserControl

#Region " Atributos "

    Private _Tela_Pai As Tela_Movimento_Ordem_Servico_Configuracoes_Gerais

    ''' <summary>
    ''' Declared WithEvents so its DirtyChanged event is handled below; it tracks the fields of the
    ''' container it is given.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker


#End Region

#Region " Propriedades "

    Public Property Tela_Pai() As Tela_Movimento_Ordem_Servico_Configuracoes_Gerais
        Get
            Return _Tela_Pai
        End Get
        Set(value As Tela_Movimento_Ordem_Servico_Configuracoes_Gerais)
            _Tela_Pai = value
        End Set
    End Property

#End Region

    Public Sub New()
        InitializeComponent()

        _DChecker = New DirtyChecker()
        ' The container is assigned here, before Start is first called from Loaded, so tracking
        ' covers this control's fields.
        _DChecker.Container = Me
    End Sub

    Private Sub _DChecker_DirtyChanged(ByVal sender As System.Windows.DependencyObject, ByVal e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' The save button follows the dirty state, so it is enabled only while the fields differ
        ' from the baseline taken at the last Start.
        B_Gravar_Situacao.IsEnabled = e.Dirty
    End Sub

#Region "Botões"
    ''' <summary>
    ''' Runs when the save button asks for validation. Setting e.Ocorreu_Erro tells the button that
    ''' the save failed or was cancelled. Validation errors on the "Nome" field move focus to the
    ''' Situacao field and show the message there.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(ByVal sender As Object, ByVal e As Valida_GravacaoEventArgs) Handles B_Gravar_Situacao.Valida_Gravacao
        Dim ControleFoco As System.Windows.Controls.Control = B_Gravar_Situacao
        Dim Mensagem As String = ""

        Try

            ' Ordem 0 marks a row that has not been saved. It is read before Gravar_Linha so the
            ' branch further down uses the state from before the write.
            Dim Esta_Adicionando As Boolean = Tela_Pai.Controlador.Controlador_Situacoes.Linha.Ordem = 0

            Dim Confirmou_Concluida As Boolean = False
            Dim Situacao_Anterior As Configuracoes_Ordem_Servico_Situacoes = Nothing

            ' Only one status is meant to be concluded. When this row is marked concluded and
            ' Habilita_Concluido is False, the status already concluded in the list is found and
            ' the user must confirm the change.
            If Tela_Pai.Controlador.Controlador_Situacoes.Linha.Concluida And Tela_Pai.Controlador.Controlador_Situacoes.Habilita_Concluido = False Then
                Situacao_Anterior = (From Sit In Tela_Pai.Controlador.Controlador_Situacoes.Lista Select Sit_Convertida = DirectCast(Sit, Configuracoes_Ordem_Servico_Situacoes) Where Sit_Convertida.Concluida = True).FirstOrDefault

                If Dialogo_Modal.Mostrar("Atenção", "A situação '" & Situacao_Anterior.Nome_Situacao & "' já está configurada para definir uma OS como concluída." & vbNewLine & "Deseja realmente alterar?", ControleFoco, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Media) = "Sim" Then
                    Confirmou_Concluida = True
                Else
                    ' Answering "Não" stops here, before anything is written.
                    e.Ocorreu_Erro = True
                    Exit Sub
                End If
            End If

            Tela_Pai.Controlador.Controlador_Situacoes.Gravar_Linha()

            ' After the current row is written, the previously concluded status is loaded by its
            ' Ordem through a separate data object, unmarked and written. Its in-memory list entry
            ' is then updated to match.
            If Confirmou_Concluida = True Then
                Dim Gerais As New S9_Classes.Classe_Configuracoes_Gerais_Ordem_Servico_Situacoes
                Gerais.Acha1(Function(S) S.Ordem = Situacao_Anterior.Ordem, Nothing, True)
                Gerais.Linha.Concluida = False
                Gerais.Gravar_Linha()

                Situacao_Anterior.Concluida = False
            End If

            ' A new row is copied into a fresh list item. An existing row is matched by Ordem and
            ' copied over that item; if no item matches, the list is left unchanged.
            If Esta_Adicionando = True Then
                Dim Gerais_Situacao As New Configuracoes_Ordem_Servico_Situacoes

                Transfere_Dados(Tela_Pai.Controlador.Controlador_Situacoes.Linha, Gerais_Situacao, Nothing, Nothing, True)

                Tela_Pai.Controlador.Controlador_Situacoes.Lista.Add(Gerais_Situacao)
            Else

                Dim Gerais_Situacao = (From Situacao In Tela_Pai.Controlador.Controlador_Situacoes.Lista
                                             Select Situacao_Convertida = DirectCast(Situacao, Configuracoes_Ordem_Servico_Situacoes)
                                             Where Situacao_Convertida.Ordem = Tela_Pai.Controlador.Controlador_Situacoes.Linha.Ordem).FirstOrDefault

                If Gerais_Situacao IsNot Nothing Then
                    Transfere_Dados(Tela_Pai.Controlador.Controlador_Situacoes.Linha, Gerais_Situacao, Nothing, Nothing, True)
                End If
            End If

            ' Restarting takes the saved values as the new baseline, which disables the save
            ' button again.
            Me._DChecker.Start()

            Log.Log.Escrever(Log.[Enum].Modulo.PROCESSO, Log.[Enum].Telas.Tela_Movimento_Ordem_Servico_Configuracoes, Log.[Enum].Acao_INTERMEDIARIO.ALTEROU, "Alterou Configurações de O.S.")

        Catch exc As Campo_Incorreto
            e.Ocorreu_Erro = True

            Mensagem = exc.Message

            If exc.Nome_Campo = "Nome" Then
                ControleFoco = Situacao
                Situacao.Mensagem_Erro = exc.Message
            End If

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, ControleFoco, Nothing, "", TextAlignment.Center, False, True, False)

        Catch exc As Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True

            Mensagem = exc.Message

            If exc.Nome_Campo = "Nome" Then
                ControleFoco = Situacao
                Situacao.Mensagem_Erro = exc.Message
            End If

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, ControleFoco, Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As Exception
            e.Ocorreu_Erro = True

            Mensagem = ex.Message

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, ControleFoco, Nothing, "", TextAlignment.Center, False, True, False)

        End Try
    End Sub

    ''' <summary>
    ''' Asks before discarding pending changes. Tracking is paused while the blank row and title are
    ''' set so those changes are not counted as edits, and Start then takes a fresh baseline.
    ''' </summary>
    Private Sub B_Novo_Click() Handles B_Novo_Situacao.Click
        If _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Situacao, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then Exit Sub

        _DChecker.Pausado = True

        Tela_Pai.Controlador.Controlador_Situacoes.Nova_Linha()

        Tela_Pai.Controlador.Controlador_Situacoes.Configura_Titulo_Situacao("Adicionar Situação")

        Situacao.Focus()

        _DChecker.Start()
    End Sub

    ''' <summary>
    ''' Leaves through the parent screen after the same confirmation about discarding changes.
    ''' </summary>
    Private Sub B_Voltar_Click() Handles B_Voltar_Situacao.Click
        If _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Situacao, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then Exit Sub

        Tela_Pai.Remove_Tela_Situacao()
    End Sub
#End Region

#Region "Teclas"
    ''' <summary>
    ''' F2 saves only when the button is enabled, that is, when something has changed. F5 starts a
    ''' new row and Escape goes back. Other keys are left unhandled so they still reach the focused
    ''' controls.
    ''' </summary>
    Private Sub Tela_Movimento_Ordem_Servico_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        e.Handled = True

        Select Case e.Key
            Case Key.F2
                If B_Gravar_Situacao.IsEnabled = True Then
                    B_Gravar_Situacao.Focus()
                    B_Gravar_Situacao.Gravar(False)
                End If
            Case Key.F5
                B_Novo_Click()
            Case Key.Escape
                B_Voltar_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub
#End Region

#Region "Loaded"

    Private Sub Tela_Movimento_Ordem_Servico_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Situacao.Focus()

        ' Loaded can fire again when the control is re-added to the visual tree. The static flag
        ' lets only the first load start tracking, so later loads keep the current baseline.
        Static Once_Loaded As Boolean = False

        If Once_Loaded = False Then
            Once_Loaded = True

            Me._DChecker.Start()
        End If

    End Sub

    Private Sub B_Ajuda_OS_Configuracoes_Adiconar_Situacao_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_OS_Configuracoes_Adiconar_Situacao.MouseUp
        ' The static reference keeps the last help popup. A new one opens only if none exists yet
        ' or the last one is closed, so repeated clicks do not stack popups.
        Static Ajuda_Concluir_OS As Ajuda_OS_Adicionar_Situacao_Concluir_OS

        If Ajuda_Concluir_OS Is Nothing OrElse Ajuda_Concluir_OS.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechada Then
            Ajuda_Concluir_OS = New Ajuda_OS_Adicionar_Situacao_Concluir_OS

            Ajuda_Concluir_OS.Mostrar(Me, B_Ajuda_OS_Configuracoes_Adiconar_Situacao, Nothing)
        End If
    End Sub
#End Region

End Class
