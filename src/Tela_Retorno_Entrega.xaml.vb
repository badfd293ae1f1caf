' Code-behind for a screen where a transport order's notes are split between a delivered list and
' a not-delivered list, then validated and saved through a Classe_Transporte_Retorno_Entrega
' controller that is also the DataContext. Loading and saving both pause the DirtyChecker and show
' a circular wait overlay held in _Espera_Circular. Whichever path clears that field hides the
' overlay and decides where focus goes. Moving notes to not-delivered goes through a
' Tela_Motivo_Info overlay, while moving them back calls the controller directly. The controller's
' Confirmacao_Concluida event closes the screen and hands control to Tela_Pai, which must be set
' before saving or going back.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Classe_Dados
Imports S9_Classe_Dados.S9DbContext
Imports S9_Classes
Imports S9_Classes.Classe_Transporte_Retorno_Entrega
Imports S9_DirtyChecker
Imports S9_Excecao
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Modulo_Animacoes


Partial Public Class Tela_Retorno_Entrega

  Private WithEvents _Dialogo_Copiar As Dialogo
  ''' <summary>
  ''' Wait overlay currently shown, or Nothing when none is; it is shared by Inicia_Tela, the
  ''' confirm handler and Controlador_Pesquisas_Concluidas, and only the path that finds it
  ''' non-Nothing hides it.
  ''' </summary>
  Private _Espera_Circular As Espera_Circular

  Private WithEvents _Controlador As New Classe_Transporte_Retorno_Entrega
  Public WithEvents _DChecker As DirtyChecker
  ''' <summary>
  ''' Parent screen; Voltar and a successful confirmation dereference it, so it must be assigned
  ''' before either can run.
  ''' </summary>
  Private _Tela_Pai As DispatchScreen


  Public Sub New()
    Me.InitializeComponent()
    Me._DChecker = New DirtyChecker
    ' The checker tracks the controls under Grid_Raiz, which is what drives the Restore button.
    Me._DChecker.Container = Me.Grid_Raiz
    ' Entregue_Em is seeded with the controller's MSSQL_GetDate result before the DataContext is
    ' set, so the bound date shows that value on first display.
    Controlador.Entregue_Em = Controlador.MSSQL_GetDate()
    Me.DataContext = Controlador
  End Sub


  Public ReadOnly Property Controlador As Classe_Transporte_Retorno_Entrega
    Get
      Return _Controlador
    End Get
  End Property

  Public Property Tela_Pai As DispatchScreen
    Set(value As DispatchScreen)
      _Tela_Pai = value
    End Set
    Get
      Return _Tela_Pai
    End Get
  End Property

  Private Async Sub Inicia_Tela()
    ' The transport's notes are read again with the checker paused, as after a confirmation, and
    ' the checker starts on what was read. Controlador_Pesquisas_Concluidas hides the overlay.
    Me._DChecker.Pausado = True
    Me._Espera_Circular = New Espera_Circular With {.Focusable = False, .IsTabStop = False}
    Exibir_Tela(Me._Espera_Circular, Me.Grid_Raiz, Me.Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, False, Nothing)
    ' Assigning the property to itself still runs its setter, which is what causes the reread;
    ' removing this line as a no-op would stop Inicia_Tela and Restore from reloading anything.
    Me._Controlador.Ordem_Transporte = Me._Controlador.Ordem_Transporte
    Me._DChecker.Start()
  End Sub

  ''' <summary>
  ''' Returns the first delivered item whose first JaltaRioTextBox is blank or whitespace, or
  ''' Nothing if there is none. ContainerFromItem gives Nothing for items without a generated
  ''' container, and those items are then skipped because no text box is found.
  ''' </summary>
  Private Function Encontra_Primeiro_Entregue_Para_Vazio() As Control
    For Each ItLbx As Object In Me.ListBox_Notas_Entregue.Items
      Dim iItem As DependencyObject = Me.ListBox_Notas_Entregue.ItemContainerGenerator.ContainerFromItem(ItLbx)
      Dim iTb_Ent_Para As JaltaRioControls.JaltaRioTextBox = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Child(Of JaltaRioControls.JaltaRioTextBox)(iItem, False)
      If iTb_Ent_Para IsNot Nothing AndAlso String.IsNullOrWhiteSpace(iTb_Ent_Para.Text) Then
        Return iTb_Ent_Para
      End If
    Next
    Return Nothing
  End Function

  Private Sub Tela_Retorno_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
    ' Overlays such as Dialogo and Tela_Motivo_Info are shown inside this screen's grid, so their
    ' key presses bubble up here and are left alone.
    If Not TypeOf e.OriginalSource Is UIElement Then Exit Sub
    Dim iDialogo As Dialogo = Arvore_Visual.Localiza_Visual_Parent(Of Dialogo)(CType(e.OriginalSource, FrameworkElement), Nothing)
    If iDialogo IsNot Nothing Then Exit Sub
    Dim iTela_Consulta As Tela_Retorno_Entrega = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Retorno_Entrega)(CType(e.OriginalSource, UIElement), Nothing)
    Dim iTela_Info As Tela_Motivo_Info = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Motivo_Info)(CType(e.OriginalSource, UIElement), Nothing)
    If iTela_Info IsNot Nothing Then Exit Sub
    If iTela_Consulta IsNot Nothing Then
      ' F2, Escape and F5 are marked handled even when their button is disabled; any other key is
      ' released again in Case Else.
      e.Handled = True
      Select Case e.Key
        Case Key.F2
          If Me.B_Confirmar_Retorno_Entrega.IsEnabled Then
            ' Moving focus first lets an editor whose binding updates on lost focus commit its
            ' value before validation reads the controller.
            Me.B_Confirmar_Retorno_Entrega.Focus()
            Me.B_Confirmar_Retorno_Entrega_Click()
          End If
        Case Key.Escape
          If Me.B_Voltar.IsEnabled AndAlso Me.B_Voltar.IsVisible Then
            Me.B_Voltar_Click()
          End If
        Case Key.F5
          If Me.B_Restaurar_Retorno_Entrega.IsEnabled AndAlso Me.B_Restaurar_Retorno_Entrega.IsVisible Then
            Me.B_Restaurar_Retorno_Entrega_Click()
          End If
        Case Else
          e.Handled = False
      End Select
    End If
  End Sub

  Private Sub Tela_Carregada() Handles MyBase.Loaded
    ' Loaded can fire again when the element is re-added to the visual tree; the Static flag makes
    ' Inicia_Tela run only on the first load.
    Static _screenLoaded As Boolean
    If _screenLoaded Then Exit Sub
    _screenLoaded = True
    Me.Inicia_Tela()
  End Sub

  'Atualiza Estado do Botão Restaurar
  Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
    ' Restore is enabled only while the checker reports unsaved changes.
    Me.B_Restaurar_Retorno_Entrega.IsEnabled = e.Dirty
  End Sub

#Region "Listas"


  Private Sub B_Incluir_Lista_Click(sender As Object, e As RoutedEventArgs) Handles B_Incluir_Lista.MouseUp
    ' Copies the selection into a new list, so later changes to the selection do not alter what is
    ' passed on.
    Dim iItens_Selecionados As New List(Of View_Movimento_Entrega)(From Dt As View_Movimento_Entrega In Me.ListBox_Notas_Entregue.SelectedItems)
    If iItens_Selecionados Is Nothing OrElse iItens_Selecionados.Count = 0 Then
      Dialogo.Exibir(Me.Grid_Raiz, Me.Tela_Em_Si, "Atenção", "Selecione o item que deseja incluir na lista de NFs não entregues.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.B_Incluir_Lista, Nothing, "", TextAlignment.Center, False, True, False)
    Else
      Dim iTela As New Tela_Motivo_Info
      iTela.Tela_Pai = Me
      ' Nothing is moved here; the selected notes are handed to Tela_Motivo_Info, and focus
      ' returns to this button when it closes.
      iTela.Nfs_Selecionadas = iItens_Selecionados
      iTela.Retorno_Foco = Me.B_Incluir_Lista
      Exibir_Tela(iTela, Me.Grid_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End If
  End Sub

  Private Sub B_Incluir_Todos_Lista_Click(sender As Object, e As RoutedEventArgs) Handles B_Incluir_Todos_Lista.MouseUp
    ' Snapshot of every delivered note. There is no empty check, so an empty list still opens
    ' Tela_Motivo_Info.
    Dim iLista_Nao_Entregue As List(Of View_Movimento_Entrega) = New List(Of View_Movimento_Entrega)(From Mv As View_Movimento_Entrega In Me.Controlador.Lista_Entregue)
    Dim iTela As New Tela_Motivo_Info
    iTela.Tela_Pai = Me
    iTela.Nfs_Selecionadas = iLista_Nao_Entregue
    iTela.Retorno_Foco = Me.B_Incluir_Todos_Lista
    Exibir_Tela(iTela, Me.Grid_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
  End Sub

  Private Sub B_Remover_Lista_Click(sender As Object, e As RoutedEventArgs) Handles B_Remover_Lista.MouseUp
    Dim iItens_Selecionados As New List(Of View_Movimento_Entrega)(From Dt As View_Movimento_Entrega In Me.ListBox_Notas_Nao_Entregue.SelectedItems)
    If iItens_Selecionados Is Nothing OrElse iItens_Selecionados.Count = 0 Then
      Dialogo.Exibir(Me.Grid_Raiz, Me.Tela_Em_Si, "Atenção", "Selecione o item que deseja remover da lista de NFs não entregues.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.B_Remover_Lista, Nothing, "", TextAlignment.Center, False, True, False)
    Else
      ' Notes go back to delivered directly, with no reason screen, and Atualiza refreshes the
      ' controller afterwards.
      Me.Controlador.Altera_Para_Entregue(iItens_Selecionados)
      Me.Controlador.Atualiza()
    End If
  End Sub

  Private Sub B_Remover_Todos_Lista_Click(sender As Object, e As RoutedEventArgs) Handles B_Remover_Todos_Lista.MouseUp
    ' The copy keeps the argument independent of Lista_Nao_Entregue while the controller works on
    ' the notes.
    Dim iLista_Entregue As List(Of View_Movimento_Entrega) = New List(Of View_Movimento_Entrega)(From Mv As View_Movimento_Entrega In Me.Controlador.Lista_Nao_Entregue)
    Me.Controlador.Altera_Para_Entregue(iLista_Entregue)
    Me.Controlador.Atualiza()
  End Sub

#End Region

  Private Sub B_Confirmar_Retorno_Entrega_Click() Handles B_Confirmar_Retorno_Entrega.Click
    Dim iCaption As String = String.Empty
    Dim iNome_Controle_Foco As Control = Me.B_Confirmar_Retorno_Entrega
    Try
      Me._DChecker.Pausado = True
      Me._Espera_Circular = New Espera_Circular With {.Focusable = False, .IsTabStop = False}
      Exibir_Tela(Me._Espera_Circular, Me.Grid_Raiz, Me.Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, False, Nothing)
      ' Validation runs before Gravar, so a blank required field throws Campo_Obrigatorio_Branco
      ' and nothing is saved.
      Me._Controlador.Valida_Dados()
      Me._Controlador.Gravar()
      Me._Controlador.Atualiza()
      Me._DChecker.Start()
    Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
      iCaption = ex.Message
      ' The field name selects where focus returns after the message. Any other field name keeps
      ' focus on the confirm button, but its message is still shown.
      Select Case ex.Nome_Campo
        Case "Data da Entrega"
          iNome_Controle_Foco = Me.Data_Entrega
          Me.Data_Entrega.Mensagem_Erro = ex.Message
        Case "Entregue Para"
          ' For example, if the second delivered note has an empty recipient, its text box gets
          ' the error and the focus. If no blank box is found, focus falls back to the confirm
          ' button.
          iNome_Controle_Foco = Me.Encontra_Primeiro_Entregue_Para_Vazio
          If iNome_Controle_Foco Is Nothing Then
            iNome_Controle_Foco = Me.B_Confirmar_Retorno_Entrega
          Else
            CType(iNome_Controle_Foco, JaltaRioControls.JaltaRioTextBox).Mensagem_Erro = ex.Message
          End If
      End Select
    Catch ex As Exception
      ' Any other failure only supplies the text for the dialog; focus returns to the confirm
      ' button.
      iCaption = ex.Message
    End Try

    If Me._Espera_Circular IsNot Nothing Then
      Ocultar_Tela(Me._Espera_Circular, 200, 0, True,
                          Sub()
                            ' The dialog or focus change waits for the overlay-hide callback, so
                            ' it appears after the overlay is gone.
                            If Not String.IsNullOrEmpty(iCaption) Then
                              Dialogo.Exibir(Me.Grid_Raiz, Me.Tela_Em_Si, "Atenção", iCaption, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, iNome_Controle_Foco, Nothing, "", TextAlignment.Center, False, True, False)
                            Else
                              Me.B_Confirmar_Retorno_Entrega.Focus()
                            End If
                          End Sub, False, Nothing)
      ' Clearing the field right away means a Pesquisas_Concluidas handler queued by Atualiza
      ' later finds no overlay, so it neither hides it again nor moves focus.
      Me._Espera_Circular = Nothing
    End If
  End Sub

  Private Sub B_Restaurar_Retorno_Entrega_Click() Handles B_Restaurar_Retorno_Entrega.Click
    ' Restore rereads the notes from the controller, discarding edits, and restarts the checker.
    Me.Inicia_Tela()
  End Sub

  Private Sub B_Voltar_Click() Handles B_Voltar.Click
    ' If Confirma_Cancelar_Alteracoes returns False, the user stays on this screen.
    If Not Me._DChecker.Confirma_Cancelar_Alteracoes(Me.B_Voltar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub
    Ocultar_Tela(Me, 300, 0, True, Sub() Me.Tela_Pai.B_Confirmar_Retorno.Focus(), False, Nothing)
  End Sub

#Region "Controlador"

  Private Sub Controlador_Pesquisas_Concluidas(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles _Controlador.Pesquisas_Concluidas
    ' BeginInvoke queues the work on this screen's dispatcher, so it runs on the UI thread
    ' whichever thread raises the event.
    Me.Dispatcher.BeginInvoke(
         Sub()
           If Me._Espera_Circular IsNot Nothing Then
             Ocultar_Tela(Me._Espera_Circular, 200, 0, True,
                          Sub()
                            ' After a load, focus goes to the first blank recipient box, or to the
                            ' include button when every box is filled.
                            Dim iCampo_Foco As Control = Me.Encontra_Primeiro_Entregue_Para_Vazio()
                            If iCampo_Foco IsNot Nothing Then
                              iCampo_Foco.Focus()
                            Else
                              Me.B_Incluir_Lista.Focus()
                            End If
                          End Sub, False, Nothing)
             Me._Espera_Circular = Nothing
           End If
         End Sub)
  End Sub

#End Region

  Private Sub Controlador_Confirmacao_Concluida(ex As Exception, Sequencias_Entregues As IEnumerable(Of Integer)) Handles _Controlador.Confirmacao_Concluida
    ' A failed confirmation leaves the screen open.
    If ex IsNot Nothing Then
      Exit Sub
    End If
    ' The parent is refreshed before this screen starts hiding, and the callback then either shows
    ' the delivered sequences on the parent or focuses its vehicle search.
    Me.Tela_Pai.Atualiza()
    Ocultar_Tela(Me, 300, 0, True,
                      Sub()
                        If Sequencias_Entregues IsNot Nothing AndAlso Sequencias_Entregues.Count > 0 Then
                          Me.Tela_Pai.Exibir_Recebimento_Sequencias_Entregues(Sequencias_Entregues)
                        Else
                          Me.Tela_Pai.Busca_Veiculo.Focus()
                        End If
                      End Sub, False, Nothing)
  End Sub

End Class
