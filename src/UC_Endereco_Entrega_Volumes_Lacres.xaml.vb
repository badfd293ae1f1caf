' Screen for editing one delivery volume and its seals, opened as an overlay from a parent volume
' screen whose controllers it shares. Assigning Tela_Pai wires up the volume and seal controllers,
' so it must happen before Novo or Editar. Novo or Editar then loads a line and shows the screen.
' Adding or editing a seal opens a child seal screen, while removing one saves the seal list.
' Closing detaches the shared controllers' events and either reloads the parent (after a save) or
' just returns focus to it.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Funcoes

Public Class UC_Endereco_Entrega_Volumes_Lacres

#Region "Variáveis / Objetos"

    ''' <summary>
    ''' Tracks edits to the controls inside Tela_Raiz and drives whether B_Gravar is enabled.
    ''' </summary>
    Private WithEvents _DChecker As S9_DirtyChecker.DirtyChecker
    ''' <summary>
    ''' True after Adicionar, False after Editar; decides which button gets focus back in
    ''' Retorna_Foco and Volumes_Pesquisa_Concluida.
    ''' </summary>
    Private _Tela_Novo As Boolean = False
    Private _Espera_Circular As New S9_Funcoes.Espera_Circular()
    ''' <summary>
    ''' Set once any save succeeds and never reset; on Voltar it decides whether the parent reloads
    ''' its list.
    ''' </summary>
    Private _Gravou As Boolean = False

#End Region

#Region "Atributos"

    Private _Tela_Pai As UC_Endereco_Entrega_Volumes
    Public Property Tela_Pai As UC_Endereco_Entrega_Volumes
        Get
            Return _Tela_Pai
        End Get
        Set(ByVal value As UC_Endereco_Entrega_Volumes)
            ' Setting the WithEvents fields below attaches this control's Handles methods to
            ' controllers that the parent also uses, so their events reach both screens.
            _Tela_Pai = value
            _Controlador = Tela_Pai.Controlador
            _Controlador_Lacres = Tela_Pai.Controlador.Controlador_Lacres
        End Set
    End Property

    Private WithEvents _Controlador_Lacres As Classe_Entrega_Lacres
    Private WithEvents _Controlador As Classe_Entrega_Volumes
    Public ReadOnly Property Controlador As Classe_Entrega_Volumes
        Get
            Return _Controlador
        End Get
    End Property



#End Region

#Region "Inicia"

    Public Sub New()
        InitializeComponent()

        _DChecker = New S9_DirtyChecker.DirtyChecker()
        ' The checker only watches bindings inside Tela_Raiz; controls outside it are never
        ' flagged as dirty.
        _DChecker.Container = Tela_Raiz
    End Sub

#End Region

#Region "Métodos"

    ''' <summary>
    ''' Shows the busy overlay over the whole screen during a list save; Oculta_Espera_Circular
    ''' hides it again.
    ''' </summary>
    Sub Mostra_Espera_Circular()
        Call S9_Funcoes.Modulo_Animacoes.Exibir_Tela(
                                _Espera_Circular,
                                Tela_Raiz,
                                Tela_Em_Si,
                                True,
                                200, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    ''' <summary>
    ''' The focus call runs in the hide animation's completion callback, so focus lands after the
    ''' overlay is gone.
    ''' </summary>
    Private Sub Oculta_Espera_Circular(ByVal Objeto_Foco As System.Windows.Controls.Control)

        Call S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(
                                _Espera_Circular,
                                200, 0, True,
                                Sub()
                                    '-> Retorna o foco.
                                    Objeto_Foco.Focus()
                                End Sub, False, Nothing)
    End Sub


    Sub Retorna_Foco()
        If _Tela_Novo = True Then
            B_Adicionar.Focus()
        Else
            B_Editar.Focus()
        End If
    End Sub

    Sub Novo(ByVal Grid_Raiz As System.Windows.Controls.Grid, ByVal Grid_Em_Si As System.Windows.Controls.Grid)
        ' Requires Tela_Pai to be set, because Controlador and the movement line both come from
        ' it.
        Controlador.Nova_Linha()

        Controlador.Linha.Ordem_Movimento = Tela_Pai.Controlador_Movimento_Entrega.Controlador_Movimento.Linha.Ordem

        '->
        If Controlador.Lista IsNot Nothing AndAlso Controlador.Lista.Count = 0 Then
            Controlador.Linha.Peso_Bruto = Tela_Pai.Controlador_Movimento_Entrega.Controlador_Movimento.Linha.Peso_Final
            Controlador.Linha.Peso_Liquido = Tela_Pai.Controlador_Movimento_Entrega.Controlador_Movimento.Linha.Peso_Liquido_Final
        End If

        '->
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Me,
                                              Grid_Raiz,
                                              Grid_Em_Si,
                                              True,
                                              300, 0, True, Nothing, Nothing, True, Nothing)

        '->
        _DChecker.Start()
    End Sub

    Sub Editar(ByVal Ordem_Volume As Int32, ByVal Grid_Raiz As System.Windows.Controls.Grid, ByVal Grid_Em_Si As System.Windows.Controls.Grid)
        ' Acha1 makes the found volume the current Linha; if it is not found, the screen is never
        ' shown and only a dialog appears over the parent grids.
        Dim _Achou As Boolean = Controlador.Acha1(Ordem_Volume)

        '->
        If _Achou Then

            '->
            S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Me,
                                                  Grid_Raiz,
                                                  Grid_Em_Si,
                                                  True,
                                                  300, 0, True, Nothing, Nothing, True, Nothing)
            '->
            _DChecker.Start()
        Else
            S9_Funcoes.Dialogo.Exibir(Grid_Raiz, Grid_Em_Si, "Atenção", "Registro não encontrado.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
        End If
    End Sub

#Region "Tela"

    ''' <summary>
    ''' Unlike Novo, this does not pre-fill weights, even when the list is empty.
    ''' </summary>
    Private Sub B_Novo_Click() Handles B_Novo.Click
        If _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then Exit Sub
        Call S9_Funcoes.Funcoes.Limpa_Mensagens_Erro(Me)
        Controlador.Nova_Linha()

        Controlador.Linha.Ordem_Movimento = Tela_Pai.Controlador_Movimento_Entrega.Controlador_Movimento.Linha.Ordem

        '->
        _DChecker.Start()

        Call Text_Quantidade.Focus()
    End Sub

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' Save is possible only while something differs from the last Start baseline.
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub UC_Endereco_Entrega_Volumes_Lacres_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marked handled first; the final branch clears it so that keys other than Esc, F2 and F5
        ' still reach the focused control.
        e.Handled = True

        '-> Voltar
        If e.Key = Key.Escape Then
            '-> Voltar.
            If B_Voltar.IsEnabled Then B_Voltar_Click()
        ElseIf e.Key = Key.F2 Then
            If B_Gravar.IsEnabled Then
                '-> Gravar.
                Call B_Gravar.Focus()
                ' Gravar on the button raises Valida_Gravacao, which is handled by
                ' B_Gravar_Gravacao.
                Call B_Gravar.Gravar(False)
            End If
        ElseIf e.Key = Key.F5 Then
            If B_Novo.IsEnabled Then
                '-> Novo.
                Call B_Novo.Focus()
                Call B_Novo_Click()
            End If
        Else
            e.Handled = False
        End If
    End Sub

    Private Sub Tela_Carregada() Handles Me.Loaded
        ' Loaded can fire again when the control re-enters the visual tree; the static flag keeps
        ' DataContext from being reset and focus from being stolen.
        Static _Ja_Carregou As Boolean
        If _Ja_Carregou Then Exit Sub
        _Ja_Carregou = True

        Me.DataContext = Controlador
        Text_Quantidade.Focus()
    End Sub

#End Region


#Region "Botões"


    Private Sub B_Editar_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles B_Editar.Click
        ' Set before the selection check, so a rejected click still switches the focus target to
        ' B_Editar.
        _Tela_Novo = False


        If ListBox_Lacres.SelectedItems.Count = 0 Then
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione o Lacre que deseja editar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, B_Editar, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Dim _Classe As Movimento_Entrega_Volumes_Lacres = ListBox_Lacres.SelectedItem
        Dim _Tela_Editar As UC_Endereco_Entrega_Volumes_Lacres_Adicionar_Lacre = New UC_Endereco_Entrega_Volumes_Lacres_Adicionar_Lacre
        _Tela_Editar.Tela_Pai = Me
        ' The child screen looks the seal up by its Ordem and reuses this screen's grids as its
        ' overlay host.
        _Tela_Editar.Editar(_Classe.Ordem, Tela_Raiz, Tela_Em_Si)
    End Sub

    Private Sub B_Adicionar_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles B_Adicionar.Click
        _Tela_Novo = True

        Dim _Tela_Editar As UC_Endereco_Entrega_Volumes_Lacres_Adicionar_Lacre = New UC_Endereco_Entrega_Volumes_Lacres_Adicionar_Lacre
        _Tela_Editar.Tela_Pai = Me
        ' A new seal is tied to the current volume through Controlador.Linha.Ordem.
        _Tela_Editar.Novo(Controlador.Linha.Ordem, Tela_Raiz, Tela_Em_Si)
    End Sub

    Private Sub B_Remover_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles B_Remover.Click

        If ListBox_Lacres.SelectedItems.Count = 0 Then
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione o Lacre que deseja remover.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, B_Remover, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Dim _Dialogo As S9_Funcoes.Dialogo = New S9_Funcoes.Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", "Essa operação não poderá ser desfeita. Deseja continuar?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Normal, Nothing, B_Remover, False, "", True, False)

        '->
        AddHandler _Dialogo.Dialogo_Concluido, AddressOf Dialogo_Click
    End Sub

    Private Sub Dialogo_Click(ByVal Dialogo As S9_Funcoes.Dialogo, ByVal e1 As S9_Funcoes.Dialogo_Concluido_EventArgs)
        ' Any answer other than "Não" proceeds with the deletion.
        If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

        Dim _Classe As Movimento_Entrega_Volumes_Lacres = ListBox_Lacres.SelectedItem
        ' The removal goes into the shared seal list before saving. Gravar_Lista persists the
        ' whole list, and its completion is handled in Lacres_Gravar_Lista_Concluido.
        Controlador.Controlador_Lacres.Lista.Remove(_Classe)

        '->
        Call Mostra_Espera_Circular()

        Controlador.Controlador_Lacres.Gravar_Lista()

    End Sub

    Private Sub B_Gravar_Gravacao(sender As System.Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Dim _Controle As System.Windows.Controls.Control = Nothing
        Dim _Texto_Erro_Simples As String = String.Empty

        Try
            '-> Dados Gerais
            Controlador.Validar_Linha()

            ' Validar_Linha throws on invalid data, so Gravar_Linha is reached only for a valid
            ' line.
            Controlador.Gravar_Linha()

            '->
            _Gravou = True

            '->
            _DChecker.Start()

            '->
            B_Voltar.Focus()

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Tells the save button the save failed.
            e.Ocorreu_Erro = True

            '-> Mensagem de erro.
            _Texto_Erro_Simples = ex.Message

            Select Case ex.Nome_Campo
                Case "Quantidade"
                    ' Only the Quantidade field is mapped to a control. For any other field,
                    ' _Controle stays Nothing, and the dialog returns focus to no specific
                    ' control.
                    _Controle = Text_Quantidade
                    Text_Quantidade.Mensagem_Erro = ex.Message

                Case Else
            End Select

            '->
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", _Texto_Erro_Simples, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, _Controle, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As Exception
            e.Ocorreu_Erro = True

            _Texto_Erro_Simples = ex.Message

            '->
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", _Texto_Erro_Simples, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, _Controle, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

    Private Sub Cabecalho_Antes_Fechar(sender As Object, e As JaltaRioControls.ControleTelaEventArgs) Handles Cabecalho.Antes_Fechar
        '-> Cancela o sair padrão, para colocar o nosso codigo.
        e.Cancelar = True

        '-> Chama o botão voltar.
        B_Voltar_Click()
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        If _DChecker.Confirma_Cancelar_Alteracoes(B_Voltar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then Exit Sub

        '-> Desliga os eventos dos controladores compartilhados com a tela pai.
        RemoveHandler _Controlador.Volumes_E_Lacres_Pesquisa_Concluida, AddressOf Volumes_Pesquisa_Concluida
        ' The controllers outlive this screen because the parent keeps them; without detaching,
        ' later parent searches and saves would keep firing these handlers on a hidden control.
        RemoveHandler _Controlador_Lacres.Gravar_Lista_Concluido, AddressOf Lacres_Gravar_Lista_Concluido

        '->
        If _Gravou Then
            ' After a save the parent reloads its volumes for this movement behind its own busy
            ' overlay; otherwise it only gets focus back.
            S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)
            '->
            Tela_Pai.Mostra_Espera_Circular()
            '->
            Tela_Pai.Controlador.Pesquisar(Controlador.Linha.Ordem_Movimento, False)
        Else
            S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() Tela_Pai.Retorna_Foco(), False, Nothing)
        End If
    End Sub

#End Region

#Region "Eventos Pontuais"

    Private Sub Lacres_Gravar_Lista_Concluido() Handles _Controlador_Lacres.Gravar_Lista_Concluido
        ' BeginInvoke queues the work on the UI thread, so it runs correctly even if the
        ' controller raises the event from another thread.
        Me.Dispatcher.BeginInvoke(Sub()
                                      '->
                                      Call Oculta_Espera_Circular(B_Remover)

                                      '->
                                      _DChecker.Pausado = True
                                      ' Re-finds the current volume by its own Ordem so Linha
                                      ' reflects the list after the save.
                                      Call Controlador.Acha1(Controlador.Linha.Ordem)
                                      _DChecker.Start()

                                  End Sub)
    End Sub

    Private Sub Volumes_Pesquisa_Concluida() Handles _Controlador.Volumes_E_Lacres_Pesquisa_Concluida

        ' Focus goes back to whichever button started the last add or edit.
        If _Tela_Novo Then
            Call Oculta_Espera_Circular(B_Adicionar)
        Else
            Call Oculta_Espera_Circular(B_Editar)
        End If

        '->
        _DChecker.Pausado = True
        Call Controlador.Acha1(Controlador.Linha.Ordem)
        _DChecker.Start()
    End Sub

    Private Sub Text_Quantidade_PreviewTextInput(sender As Object, e As System.Windows.Input.TextCompositionEventArgs) Handles Text_Quantidade.PreviewTextInput
        ' Rejects typed text unless Somente_Numeros accepts it.
        e.Handled = Not S9_Funcoes.Funcoes.Somente_Numeros(e.Text)
    End Sub

#End Region

#End Region

End Class
