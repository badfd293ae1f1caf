' Lists a delivery's volumes in a grid and lets the user add, edit and remove them. Adding and
' editing open a UC_Endereco_Entrega_Volumes_Lacres screen with this control as its parent.
' Removing asks for confirmation, shows a spinner and hands the row to the volumes controller.
' That controller is taken from Controlador_Movimento_Entrega, which must be set before the first
' Loaded event because the DataContext is assigned only once. Its Listas_Gravadas and
' Volumes_E_Lacres_Pesquisa_Concluida events hide the spinner and return focus to a button.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes
Imports S9_Classes
Imports S9_Classe_Dados
Imports JaltaRioControls

Public Class UC_Endereco_Entrega_Volumes
    Public Event Fechou()

    Private WithEvents _Controlador_Movimento_Entrega As Classe_Movimento_Entrega
    Public Property Controlador_Movimento_Entrega() As Classe_Movimento_Entrega
        Get
            Return _Controlador_Movimento_Entrega
        End Get
        Set(ByVal value As Classe_Movimento_Entrega)
            _Controlador_Movimento_Entrega = value
            ' Setting the delivery controller also replaces _Controlador with its
            ' Controlador_Volumes, and WithEvents moves the event handlers to it. Assigning
            ' Nothing leaves the previous _Controlador in place.
            If _Controlador_Movimento_Entrega IsNot Nothing Then _Controlador = _Controlador_Movimento_Entrega.Controlador_Volumes
        End Set
    End Property

    Dim _Espera_Circular As New Espera_Circular
    Private WithEvents _Controlador As Classe_Entrega_Volumes
    Public ReadOnly Property Controlador() As Classe_Entrega_Volumes
        Get
            Return _Controlador
        End Get
    End Property

    ''' <summary>
    ''' True when the last lacres screen was opened by Adicionar and False when opened by Editar.
    ''' This decides which button gets focus back.
    ''' </summary>
    Private _Tela_Novo As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub Mostra_Espera_Circular()
        ' Overlays the spinner on Tela_Em_Si inside Tela_Raiz, and Oculta_Espera_Circular removes
        ' the same instance.
        Modulo_Animacoes.Exibir_Tela(_Espera_Circular, Tela_Raiz,
                                     Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    Private Sub Oculta_Espera_Circular(ByVal Objeto_Foco As Control)
        ' Focus is set in the completion callback, so it lands only after the hide animation
        ' finishes.
        Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 200, 0, True, Sub() Objeto_Foco.Focus(), False, Nothing)
    End Sub

    Public Sub Retorna_Foco()
        If _Tela_Novo Then
            B_Adicionar.Focus()
        Else
            B_Editar.Focus()
        End If
    End Sub

    Private Sub UC_Endereco_Entrega_Volumes_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled first and released in Case Else, so only Escape is consumed,
        ' and only when B_Voltar is enabled.
        e.Handled = True

        Select Case e.Key
            Case Input.Key.Escape
                If B_Voltar.IsEnabled Then B_Voltar_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Tela_Carregada() Handles Me.Loaded
        ' The Static flag makes the DataContext assignment run on the first Loaded only, since
        ' Loaded can fire again when the control re-enters the visual tree.
        Static Ja_Carregada As Boolean
        If Ja_Carregada Then Exit Sub
        Ja_Carregada = True

        Me.DataContext = Controlador
    End Sub

    Private Sub B_Editar_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles B_Editar.Click
        If DataGrid_Volumes.SelectedItems.Count = 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione um volume para editar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Editar, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        Else
            ' Only SelectedItem, the first selected row, is edited, and its Ordem identifies it to
            ' the lacres screen.
            Dim Movimento_Entrega_Volumes_Selecionado As Movimento_Entrega_Volumes = DataGrid_Volumes.SelectedItem
            _Tela_Novo = False

            Dim Tela_Lacre As New UC_Endereco_Entrega_Volumes_Lacres
            Tela_Lacre.Tela_Pai = Me
            Tela_Lacre.Editar(Movimento_Entrega_Volumes_Selecionado.Ordem, Tela_Raiz, Tela_Em_Si)
        End If
    End Sub

    Private Sub B_Adicionar_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles B_Adicionar.Click
        _Tela_Novo = True

        Dim Tela_Lacre As New UC_Endereco_Entrega_Volumes_Lacres
        Tela_Lacre.Tela_Pai = Me
        Tela_Lacre.Novo(Tela_Raiz, Tela_Em_Si)
    End Sub

    Private Sub B_Remover_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles B_Remover.Click
        If DataGrid_Volumes.SelectedItems.Count = 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione ao menos um volume para remover.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Remover, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        Else
            Dim Dialogo As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", "Essa operação não poderá ser desfeita. Deseja continuar?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Remover, False, "", True, False)
            AddHandler Dialogo.Dialogo_Concluido, AddressOf Dialogo_Sim_Nao_Concluido
        End If
    End Sub

    Private Sub Dialogo_Sim_Nao_Concluido(ByVal Dialogo As Dialogo, ByVal e As Dialogo_Concluido_EventArgs)
        ' Any answer other than "Não" goes on to remove the row.
        If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

        ' The selection is read when the dialog closes, not when Remover was clicked, and only
        ' SelectedItem is passed to the controller.
        Dim Movimento_Entrega_Volumes_Selecionado As Movimento_Entrega_Volumes = DataGrid_Volumes.SelectedItem

        ' The spinner stays up until the controller raises Listas_Gravadas.
        Mostra_Espera_Circular()
        Controlador.Remove_Volume(Movimento_Entrega_Volumes_Selecionado)
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' Fechou is raised only after the hide animation completes.
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou(), False, Nothing)
    End Sub

    Private Sub Volumes_Gravar_Lista_Concluido() Handles _Controlador.Listas_Gravadas
        ' The hide is queued through the Dispatcher so it runs on the UI thread whatever thread
        ' raised the event, and focus returns to B_Remover.
        Me.Dispatcher.BeginInvoke(New UiCallback(Sub() Oculta_Espera_Circular(B_Remover)))
    End Sub

    Private Sub Volumes_Pesquisa_Concluida() Handles _Controlador.Volumes_E_Lacres_Pesquisa_Concluida
        ' Focus returns to whichever button opened the lacres screen.
        If _Tela_Novo Then
            Oculta_Espera_Circular(B_Adicionar)
        Else
            Oculta_Espera_Circular(B_Editar)
        End If
    End Sub
End Class
