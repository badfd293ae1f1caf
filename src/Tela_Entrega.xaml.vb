' Drives a delivery screen where sales (Saídas) are assigned to vehicles, then saved, sent for
' NF-e issuing, dispatched, e-mailed and printed. All data lives in the Classe_Transporte_Entrega
' controller, which is also the DataContext. The screen calls into it and reacts to its events
' (Pesquisas_Concluidas, Atualiza_NFe_Concluido, Gravacao_Ou_Despacho_Concluido), posting UI work
' to the dispatcher. The shared _Espera_Circular field holds the busy overlay from the call that
' starts work until the event that ends it. The screen opens either under a search screen
' (Configura) or standalone (Exibir_Sem_Tela_Busca), which changes Escape handling, focus and the
' visible buttons.
Imports JaltaRioControls
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports S9_Telas.Ajuda_Tela_Entrega_Atraso
Imports S9_Classe_Dados
Imports System.Data.Entity
Imports JaltaRio_Funcoes
Imports Xceed.Wpf.DataGrid
Imports S9_Utilitarios_Dados
Imports S9_Funcoes
Imports System.Data.Linq
Imports Xceed.Wpf.DataGrid.Converters
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Ambiente.Ambiente
Imports System.ComponentModel.DataAnnotations
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados
Imports S9_Ambiente.Enumerador.Movimento
Imports S9_Ambiente.Enumerador
Imports System.Threading.Tasks
Imports S9_Funcoes.Pesquisa_Codigo.Pesquisas
Imports JaltaRio_Classe_Dados

Partial Public Class DeliveryScreen
    Implements ITela_Edicao_Local

    ''' <summary>
    ''' Screen identifier used for log entries (Grava_Log) and for choosing the help file opened by
    ''' F1.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs
        Get
            Return Enumerador.Tela_Origem_Logs.Entrega_Proprios
        End Get
    End Property

    ''' <summary>
    ''' Confirmation for e-mailing a vehicle's notes; its completion is handled in
    ''' _Dialogo_Enviar_Email_Dialogo_Concluido.
    ''' </summary>
    Private WithEvents _Dialogo_Enviar_Email As Dialogo
    Private WithEvents _Dialogo_Copiar As Dialogo
    ''' <summary>
    ''' Parent search screen set through Configura; it stays Nothing when the screen is opened with
    ''' Exibir_Sem_Tela_Busca.
    ''' </summary>
    Private WithEvents _Tela_Busca As Tela_Busca_Simples(Of S9DbContext, Frete, View_Frete_Proprio_Busca, Classe_Frete_Transporte_Proprio, DeliveryScreen)
    ''' <summary>
    ''' Busy overlay shared by the save, NF-e and dispatch paths. Gravar creates it only when it is
    ''' Nothing, and each completion handler hides it and sets it back to Nothing.
    ''' </summary>
    Private _Espera_Circular As Espera_Circular
    ''' <summary>
    ''' Holds all screen data; its events report the end of background searches, NF-e updates and
    ''' saves or dispatches.
    ''' </summary>
    Private WithEvents _Controlador As New Classe_Transporte_Entrega
    ''' <summary>
    ''' Gate for Detalhe_Entrega_ChaveChanged: a key change reloads the delivery only while this is
    ''' True. Closing and searching reset it to False.
    ''' </summary>
    Private _Iniciado As Boolean = False
    ''' <summary>
    ''' True when opened standalone: Escape then goes through B_Voltar instead of closing the
    ''' header, and focus returns to B_Voltar after searches.
    ''' </summary>
    Private _Abriu_Sem_Tela_Busca As Boolean = False
    Private WithEvents _Tela_Info As Tela_Link_Movimento
    ''' <summary>
    ''' Button that opened the movement info screen, so focus can return to it when that screen
    ''' closes.
    ''' </summary>
    Private _Ultimo_B_Info As System.Windows.Controls.Button

#Region "Propriedades"
    Public Event Tela_Fechou_Sem_Tela_Busca()

    ''' <summary>
    ''' Unsaved-change flag stored in the enabled state of B_Gravar, so marking the screen dirty is
    ''' what lets the user save. F2 and Confirma_Fechar read the same state.
    ''' </summary>
    Public Property Dirty As Boolean
        Get
            Return Me.B_Gravar.IsEnabled
        End Get
        Set(value As Boolean)
            Me.B_Gravar.IsEnabled = value
        End Set
    End Property
#End Region

    Public Sub New()
        ' Esta chamada é requerida pelo designer.
        InitializeComponent()

        ' Routed handlers catch clicks from buttons inside the item templates of both list boxes.
        ' Each handler then works out which item and which button was clicked.
        Me.ListBox_Capacidade.AddHandler(ButtonBase.ClickEvent, New RoutedEventHandler(AddressOf Botao_Detalhe_Click))
        Me.ListBox_Saidas.AddHandler(ButtonBase.ClickEvent, New RoutedEventHandler(AddressOf Botao_Informacoes_Click))

    End Sub

    Public ReadOnly Property Controlador() As Classe_Transporte_Entrega
        Get
            Return _Controlador
        End Get
    End Property

    ''' <summary>
    ''' Issues NF-e for the given vehicles after a confirmation. Unsaved assignments block it, so
    ''' the notes match what is stored.
    ''' </summary>
    Private Sub Emitir_NFe(Veiculos_Selecionados As IEnumerable(Of View_Transporte_Proprio))

        If Dirty Then
            Dialogo.Exibir(Grid_Raiz, Tela_Em_Si, "Atenção", "Grave a Entrega antes de emitir a NF-e.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande_Automatico, Nothing, B_NFe_Tipos, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' Only vehicles with at least one assigned sale count. For example, vehicles holding 3, 0
        ' and 2 sales give Qtde_Itens = 5 and Qtde_Transportes = 2.
        Dim Qtde_Itens As Integer = 0
        Dim Qtde_Transportes As Integer = 0

        For Each V In Veiculos_Selecionados
            If V.Lista_Movimento_Entrega IsNot Nothing Then

                If V.Lista_Movimento_Entrega.Count > 0 Then
                    Qtde_Itens += V.Lista_Movimento_Entrega.Count
                    Qtde_Transportes += 1
                End If

            End If
        Next

        If Qtde_Itens = 0 Then
            Dialogo.Exibir(Grid_Raiz, Tela_Em_Si, "Atenção", "Nenhum transporte possui itens atribuidos.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande_Automatico, Nothing, B_NFe_Tipos, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Dim Mensagem As String = "Foram atribuida(s) " & Qtde_Itens & " Saída(s) para despacho em " & Qtde_Transportes & " transporte(s). Cada Saída atribuída em transportes resultará em emissão de uma NF-e que só poderá ser cancelada na tela de Saída. Deseja continuar?"

        ' The default button is "Não", so the user must actively choose "Sim". The lambda below
        ' runs when the dialog completes.
        Dim Dlg As New Dialogo(Grid_Raiz, Tela_Em_Si, "Atenção", Mensagem, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Grande_Automatico, Nothing, B_NFe_Tipos, False, "", True, False)

        AddHandler Dlg.Dialogo_Concluido, Sub(d, args)

                                              If d.Botao_Selecionado = "Não" Then
                                                  Exit Sub
                                              End If

                                              ' With fiscal modules in use, the overlay is shown
                                              ' and the controller refreshes the NF-e data.
                                              ' Atualiza_NFe_Concluido then checks every note and
                                              ' calls Gravar. Without fiscal modules, it saves and
                                              ' dispatches directly.
                                              If Filial_Atual.Instancia.Utilizo_Modulos_Fiscais Then
                                                  _Espera_Circular = New Espera_Circular With {.Focusable = False, .IsTabStop = False}
                                                  Modulo_Animacoes.Exibir_Tela(_Espera_Circular, Grid_Raiz, Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, False, Nothing)

                                                  Controlador.Atualiza_Controlador_NFe(Veiculos_Selecionados, True)
                                              Else
                                                  Gravar(Veiculos_Selecionados, True)
                                              End If

                                          End Sub

    End Sub

    ''' <summary>
    ''' Dispatches the given vehicles after a confirmation, using the same counting and completion
    ''' path as Emitir_NFe. There is no Dirty check in this method.
    ''' </summary>
    Private Sub Despachar_Veiculos(Veiculos_Selecionados As IEnumerable(Of View_Transporte_Proprio))

        Dim Numero_Transportes = 0
        Dim Numero_Itens = 0

        For Each V In Veiculos_Selecionados
            If V.Lista_Movimento_Entrega IsNot Nothing Then

                If V.Lista_Movimento_Entrega.Count > 0 Then
                    Numero_Itens += V.Lista_Movimento_Entrega.Count
                    Numero_Transportes += 1
                End If

            End If
        Next

        If Numero_Itens = 0 Then
            Dialogo.Exibir(Grid_Raiz, Tela_Em_Si, "Atenção", "Nenhum transporte possui Saídas atribuidas.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande_Automatico, Nothing, B_Despachar_Tipos, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Dim Mensagem As String = "Foram atribuida(s) " & Numero_Itens & " Saída(s) para despacho. Deseja continuar?"

        Dim Dlg As New Dialogo(Grid_Raiz, Tela_Em_Si, "Atenção", Mensagem, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Grande_Automatico, Nothing, B_Despachar_Tipos, False, "", True, False)

        AddHandler Dlg.Dialogo_Concluido, Sub(d, args)

                                              If d.Botao_Selecionado = "Não" Then
                                                  Exit Sub
                                              End If

                                              If Filial_Atual.Instancia.Utilizo_Modulos_Fiscais Then
                                                  _Espera_Circular = New Espera_Circular With {.Focusable = False, .IsTabStop = False}
                                                  Modulo_Animacoes.Exibir_Tela(_Espera_Circular, Grid_Raiz, Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, False, Nothing)

                                                  Controlador.Atualiza_Controlador_NFe(Veiculos_Selecionados, True)
                                              Else
                                                  Gravar(Veiculos_Selecionados, True)
                                              End If

                                          End Sub

    End Sub

    ''' <summary>
    ''' Opens the screen standalone, embedded in Container while Container_Desabilitar is disabled,
    ''' and loads the delivery whose key is Valor_Localizar.
    ''' </summary>
    Public Sub Exibir_Sem_Tela_Busca(Container As Grid,
                                     Container_Desabilitar As Grid,
                                     Valor_Localizar As Integer,
                                     Optional Retirar_Chanfro_Ao_Exibir As Boolean = False,
                                     Optional Borda_Fundo_Modulo As Ambiente.Estilo_Borda_Fundo_Modulos = Ambiente.Estilo_Borda_Fundo_Modulos.Modulos)

        ' Set first, because Escape handling and the focus choice after searches read this flag.
        _Abriu_Sem_Tela_Busca = True

        ' Applies the border style whose resource key is the enum's name, unless Nenhum is asked
        ' for. A missing key leaves the current style.
        If Not Borda_Fundo_Modulo = Ambiente.Estilo_Borda_Fundo_Modulos.Nenhum Then
            Dim Recurso = Dicionario_Recursos("/S9_Recursos;component/Bordas_Shapes.xaml", Ex_Enumeradores.Ler_Nome(Borda_Fundo_Modulo))

            If Recurso IsNot Nothing Then
                Borda_Tela_Entrega.Style = Recurso
            End If
        End If

        ' No parent search screen exists in this mode, so _Tela_Busca becomes Nothing.
        Configura(Nothing)

        Me.DataContext = Controlador

        ' Window controls are hidden because closing goes through B_Voltar, which raises
        ' Tela_Fechou_Sem_Tela_Busca for the host.
        Cabecalho_Entrega.Mostrar_Chanfro = True
        Cabecalho_Entrega.Mostra_Fechar = False
        Cabecalho_Entrega.Mostra_Maximizar_Restaurar = False
        Cabecalho_Entrega.Mostra_Minimizar = False
        Cabecalho_Entrega.Mostra_Acoplar_Desacoplar = False

        B_Voltar.Visibility = Visibility.Visible
        ' Filtering and searching are hidden because this mode is bound to a single delivery.
        Barra_Filtro.Visibility = Visibility.Collapsed

        B_Buscar.Visibility = Visibility.Collapsed

        ' The screen is only shown and loaded when both containers are given. Otherwise just the
        ' flags and styles above take effect.
        If Not Container Is Nothing And Not Container_Desabilitar Is Nothing Then
            Modulo_Animacoes.Exibir_Tela(Me, Container, Container_Desabilitar, True, 10, 0, True, Nothing, Nothing, Not Retirar_Chanfro_Ao_Exibir, Nothing)

            Editar(Valor_Localizar, True, 0, True)
        End If

    End Sub

    ''' <summary>
    ''' Loads the ResourceDictionary at the relative pack URI and returns the entry under the key
    ''' item. The dictionary indexer gives Nothing for an unknown key.
    ''' </summary>
    Private Function Dicionario_Recursos(url As String, item As String) As Object

        Dim _d As ResourceDictionary
        Dim Resultado As Object

        Dim d As New System.Uri(url, System.UriKind.Relative)

        _d = System.Windows.Application.LoadComponent(d)
        Resultado = New Object
        Resultado = _d(item)

        Return Resultado

    End Function

#Region "ITela"


    ''' <summary>
    ''' Called by the search screen, or by Exibir_Sem_Tela_Busca with Nothing. It binds the whole
    ''' view to the controller.
    ''' </summary>
    Private Sub Configura(Tela_Pai As Tela_Busca_Simples) Implements ITela_Edicao_Local.Configura
        _Tela_Busca = Tela_Pai
        Me.DataContext = Controlador
    End Sub

    ''' <summary>
    ''' Always returns False, because this screen only edits existing deliveries and never creates
    ''' one.
    ''' </summary>
    Private Function Novo(Optional Verificar_DChecker As Boolean = False,
                          Optional Novo_Codigo As Object = 0,
                          Optional Ignorar_Foco As Boolean = False) As Boolean Implements ITela_Edicao_Local.Novo
        Return False
    End Function

    ''' <summary>
    ''' Loads the delivery on a worker thread. The Await resumes on the UI thread, so the Dirty
    ''' reset after it touches B_Gravar safely. As an Async Sub, callers cannot wait for it to
    ''' finish.
    ''' </summary>
    Private Async Sub Editar(Valor_Localizar As Object,
                             Optional Volta_Primeira_Aba As Boolean = True,
                             Optional Procura_Codigo As Object = 0,
                             Optional Usar_Ordem As Boolean = False) Implements ITela_Edicao_Local.Editar

        Await Task.Run(Sub() Controlador.Acha1_Tela_Entrega(Valor_Localizar))
        ' The plan just read holds no change until a sale is moved.
        Dirty = False

    End Sub

    ''' <summary>
    ''' Starts a save, and a dispatch too when Despachar is True. The overlay is created only if the
    ''' NF-e path has not already shown one, so two overlays never stack.
    ''' </summary>
    Private Sub Gravar(Veiculos_Selecionados As IEnumerable(Of View_Transporte_Proprio), Despachar As Boolean)
        If _Espera_Circular Is Nothing Then
            _Espera_Circular = New Espera_Circular With {.Focusable = False, .IsTabStop = False}
            Modulo_Animacoes.Exibir_Tela(_Espera_Circular, Grid_Raiz, Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, False, Nothing)
        End If

        ' Dirty is cleared as soon as the save is started, not when Gravacao_Ou_Despacho_Concluido
        ' reports the result.
        Controlador.Gravar(Veiculos_Selecionados, Despachar)
        Dirty = False
    End Sub

    ''' <summary>
    ''' Returns True when the screen may close: either nothing is unsaved, or the user chose "Sim".
    ''' </summary>
    Private Function Confirma_Fechar(Retorno_Foco As Control) As Boolean
        Dim Retorno = True

        If Dirty Then

            Dim Dlg = Dialogo_Modal.Mostrar("Atenção", "Existem alterações não gravadas. Deseja sair assim mesmo?", Retorno_Foco, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Grande_Automatico)

            If Dlg = "Não" Then
                Retorno = False
            Else
                ' Leaving confirmed, so the changes are dropped from Dirty and later checks do not
                ' ask again.
                Dirty = False
            End If

        End If

        Return Retorno
    End Function
#End Region

#Region "Cabeçalho"

    Private Sub B_Gravar_Filtros_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar_Filtros.Click
        Try
            ' Stores the current filter list and shows a notice. A failure is shown as a dialog
            ' and the notice stays hidden.
            Controlador.Controlador_Entrega.Controlador_Filtros.Gravar_Lista()
            Borda_Aviso.Visibility = Visibility.Visible
        Catch ex As Exception
            Dialogo.Exibir(Grid_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande_Automatico, Nothing, Busca_Veiculo, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

    Private Sub B_Limpar_Filtros_Click(sender As Object, e As RoutedEventArgs) Handles B_Limpar_Filtros.Click
        Controlador.Controlador_Entrega.Controlador_Filtros.Limpar_Propriedades()
    End Sub

    Private WithEvents _Dialogo_Imprimir_Autorizadas As Dialogo
    ''' <summary>
    ''' Runs when the DANFE print question completes. On "Sim" it opens the DANFE for every note in
    ''' the NF-e controller's selected list, as Saída documents.
    ''' </summary>
    Private Sub Dialogo_Imprimir_Autorizadas(sender As Object, e As Dialogo_Concluido_EventArgs) Handles _Dialogo_Imprimir_Autorizadas.Dialogo_Concluido

        If _Dialogo_Imprimir_Autorizadas.Botao_Selecionado = "Não" Then
            Exit Sub
        End If

        Dim Danfe = New Classe_Danfe
        Danfe.Abrir_Danfe(Controlador.Controlador_NFe, Identificacao_Documento.Saida, (From D In Controlador.Controlador_NFe.Lista_Selecionada Select D.Ordem_Movimento), False)

    End Sub

#End Region

#Region "Eventos_Tela"
    ''' <summary>
    ''' Screen keyboard shortcuts. Keys typed inside any Dialogo are left alone so that the dialog
    ''' handles them.
    ''' </summary>
    Private Sub Tela_Entrega_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        If Not TypeOf e.OriginalSource Is UIElement Then Exit Sub

        Dim d = Arvore_Visual.Localiza_Visual_Parent(Of Dialogo)(e.OriginalSource, Nothing)

        If Not d Is Nothing Then Exit Sub

        Dim Tela_Entrega = Arvore_Visual.Localiza_Visual_Parent(Of DeliveryScreen)(e.OriginalSource, Nothing)

        ' An e-mail screen found under the event source takes Escape first: it is hidden and its
        ' own back action runs.
        Dim Tela_Enviar_Email = Arvore_Visual.Localiza_Visual_Child(Of Tela_Enviar_NFe)(e.Source, False)

        If Not Tela_Enviar_Email Is Nothing Then

            If e.Key = Key.Escape Then

                Modulo_Animacoes.Ocultar_Tela(Tela_Enviar_Email, 300, 0, True, Sub() Tela_Enviar_Email.B_Voltar_Click(), False, Nothing)

                e.Handled = True

            End If

        ElseIf Not Tela_Entrega Is Nothing Then

            ' Marked handled up front; the Case Else resets this so that keys with no shortcut
            ' keep bubbling.
            e.Handled = True

            Select Case e.Key
                Case Key.F1
                    Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
                Case Key.F2
                    If B_Gravar.IsEnabled Then
                        B_Gravar.Focus()
                        ' F2 saves through the button's own Gravar, which leads to Valida_Gravacao
                        ' and B_Gravar_Valida_Gravacao.
                        B_Gravar.Gravar(False)
                    End If
                Case Key.Escape
                    ' Standalone mode returns through B_Voltar, and only when that button is
                    ' usable. Otherwise the header closes the screen.
                    If _Abriu_Sem_Tela_Busca Then
                        If B_Voltar.IsEnabled AndAlso B_Voltar.IsVisible Then
                            B_Voltar_Click()
                        End If
                    Else
                        If Cabecalho_Entrega.IsEnabled Then Cabecalho_Entrega.Fechar()
                    End If
                Case Key.F11
                    If B_Buscar.IsEnabled AndAlso B_Buscar.IsVisible Then
                        B_Buscar_Click(Nothing, Nothing)
                    End If
                Case Else
                    e.Handled = False
            End Select

        End If

    End Sub

    ''' <summary>
    ''' Cancels the header close when there are unsaved changes and the user declines. Focus goes
    ''' back to B_Voltar.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Cabecalho_Entrega.Antes_Fechar
        e.Cancelar = Not Confirma_Fechar(B_Voltar)
        e.Handled = True

        If Not e.Cancelar Then

            _Iniciado = False

        End If

    End Sub
#End Region

#Region "Transferir Saidas"
    ''' <summary>
    ''' Moves the selected unassigned sales into the selected vehicle. It checks, in order: a sale
    ''' is selected, vehicles exist, a vehicle is selected.
    ''' </summary>
    Private Sub B_Transfere_Nota_Veiculo_Click(sender As Object, e As RoutedEventArgs) Handles B_Transfere_Saida_Veiculo.Click

        If ListBox_Saidas.SelectedItems.Count = 0 Then
            Dim Dlg = New Dialogo(Grid_Raiz, Tela_Em_Si, "Atenção", "Selecione a Saída que deseja inserir no veículo.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande_Automatico, Nothing, B_Transfere_Saida_Veiculo, False, "", True, False)
            Exit Sub
        End If

        If ListBox_Capacidade.Items.Count = 0 Then
            Dim Dlg = New Dialogo(Grid_Raiz, Tela_Em_Si, "Atenção", "Não há veículos disponíveis para vincular essa saída.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande_Automatico, Nothing, B_Transfere_Saida_Veiculo, False, "", True, False)
            Exit Sub
        End If

        If ListBox_Capacidade.SelectedItems.Count = 0 Then
            Dim Dlg = New Dialogo(Grid_Raiz, Tela_Em_Si, "Atenção", "Selecione o veículo no qual deseja inserir a Saída.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande_Automatico, Nothing, B_Transfere_Saida_Veiculo, False, "", True, False)
            Exit Sub
        End If

        ' Copied into a plain list so the loop below works on a fixed set instead of the live
        ' SelectedItems collection.
        Dim Lista_Itens_Selecionados = New List(Of View_Movimento_Entrega)

        For Each item In ListBox_Saidas.SelectedItems
            Lista_Itens_Selecionados.Add(item)
        Next

        Dim Veiculo = CType(ListBox_Capacidade.SelectedItem, View_Transporte_Proprio)

        ' A vehicle with no sales yet may have no list, so one is created before adding.
        If Veiculo.Lista_Movimento_Entrega Is Nothing Then
            Veiculo.Lista_Movimento_Entrega = New ObjectModel.ObservableCollection(Of View_Movimento_Entrega)
        End If

        'Item é passado por referência, então ao alterar o Ordem_Transporte para minha listagem de items do transporte 
        'estou alterando também na lista principal do controle de transporte.

        For Each Item In Lista_Itens_Selecionados
            ' The sale takes the vehicle's Ordem as its transport key. For example, two sales
            ' moved to a vehicle with Ordem 7 both get Ordem_Transporte 7, and the vehicle's list
            ' grows by two.
            Item.Ordem_Transporte = Veiculo.Ordem
            Veiculo.Lista_Movimento_Entrega.Add(Item)
            Veiculo.Atualiza()
        Next

        ' Enables saving, then has the controller rebuild its sale lists to show the new
        ' assignment.
        Dirty = True
        Controlador.Controlador_Entrega.Atualiza_Listas()

    End Sub

    ''' <summary>
    ''' Reloads the current delivery when its key is set and non-zero. The reload happens only while
    ''' _Iniciado is True, because it goes through Detalhe_Entrega_ChaveChanged.
    ''' </summary>
    Private Sub B_Atualizar_Click(sender As Object, e As RoutedEventArgs) Handles B_Atualizar.Click

        If Not _Controlador.Detalhe_Entrega.Valor_Salvar Is Nothing Then

            If _Controlador.Detalhe_Entrega.Valor_Salvar = 0 Then
                Exit Sub
            Else
                Detalhe_Entrega_ChaveChanged()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Handles buttons inside a vehicle item, telling them apart by lower-cased control name. The
    ''' item's DataContext gives the vehicle, and its inner data grid gives the selected sales.
    ''' </summary>
    Private Sub Botao_Detalhe_Click(sender As Object, e As RoutedEventArgs)

        If Not TypeOf e.OriginalSource Is System.Windows.Controls.Button Then Exit Sub

        Dim Botao = DirectCast(e.OriginalSource, System.Windows.Controls.Button)

        Dim Item_Box = Arvore_Visual.Localiza_Visual_Parent(Of JaltaRioListBoxItem)(Botao, Nothing)
        Dim Grid = Arvore_Visual.Localiza_Visual_Child(Of JaltaRioDataGrid)(Item_Box, False)

        Dim Veiculo_Selecionado = CType(Item_Box.DataContext, View_Transporte_Proprio)
        Dim Lista_Itens_Selecionados = New List(Of View_Movimento_Entrega)(Grid.SelectedItems.Cast(Of View_Movimento_Entrega))

        Select Case Botao.Name.ToLower
            Case "jaltario_botao_remover_lista"
                For Each v In Lista_Itens_Selecionados
                    ' Ordem_Transporte 0 marks the sale as unassigned again. Atualiza_Listas then
                    ' shows it among the free sales.
                    v.Ordem_Transporte = 0
                    Veiculo_Selecionado.Lista_Movimento_Entrega.Remove(v)
                Next

                Dirty = True

                Veiculo_Selecionado.Atualiza()
                Controlador.Controlador_Entrega.Atualiza_Listas()

            Case "jaltario_botao_email"

                ' The vehicle's sale list; a sale with NF_Numero 0 has no authorized note, so
                ' e-mailing is refused if any such sale exists.
                Dim Veiculos = Veiculo_Selecionado.Lista_Movimento_Entrega

                If Veiculos.Where(Function(F) F.NF_Numero = 0).Any Then
                    Dialogo.Exibir(Grid_Raiz, Tela_Em_Si, "Atenção", "Uma ou mais notas não foram autorizadas. Favor verificar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande_Automatico, Nothing, Botao, Nothing, "", TextAlignment.Center, False, True, False)
                    Exit Sub
                End If

                ' The sale list is passed as the dialog's extra parameter and read back from
                ' Parametros_Adicionais when the dialog completes.
                _Dialogo_Enviar_Email = New Dialogo(Grid_Raiz, Tela_Em_Si, "Atenção", "Desejar enviar e-mail a(s) nota(s) deste transporte?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Grande_Automatico, Veiculos, Botao, False, "", True, False)

        End Select

    End Sub

    Private Sub _Dialogo_Enviar_Email_Dialogo_Concluido(Dialogo As Dialogo, Resultado As Dialogo_Concluido_EventArgs) Handles _Dialogo_Enviar_Email.Dialogo_Concluido

        If Dialogo.Botao_Selecionado = "Não" Then
            Exit Sub
        Else
            Dim Saidas = DirectCast(Resultado.Parametros_Adicionais, IEnumerable(Of View_Movimento_Entrega))
            Preparar_Envio_Email_NFe(Saidas)
        End If

    End Sub

    ''' <summary>
    ''' Reads the NF-e summaries for the given sales, matched by Ordem_Movimento, and starts the
    ''' one-by-one e-mail screens. ToList runs inside Task.Run, within the Using block, so the query
    ''' finishes before the context is disposed.
    ''' </summary>
    Private Async Sub Preparar_Envio_Email_NFe(Saidas As IEnumerable(Of View_Movimento_Entrega))

        Dim Sequencias As IEnumerable(Of Integer) = Saidas.Select(Function(F) F.Ordem_Movimento)
        Dim Resumos As IEnumerable(Of View_Movimento_Resumo_NFe) = Nothing

        Using Contexto As New S9DbContext
            Await Task.Run(Sub() Resumos = (From NFe In Contexto.Set(Of View_Movimento_Resumo_NFe)() Where Sequencias.Contains(NFe.Ordem_Movimento) Select NFe).ToList)
        End Using

        ' A stack, so the screens are offered by popping: the last summary read is shown first.
        Dim Itens_Email_NFe As New Stack(Of View_Movimento_Resumo_NFe)(Resumos)

        Me.Dispatcher.BeginInvoke(Sub() Exibir_Tela_Enviar_Email(Itens_Email_NFe))

    End Sub

    ''' <summary>
    ''' Shows one e-mail screen per summary, chained through Unloaded. For example, with three
    ''' summaries, the next screen opens when one closes, until the stack is empty. A cancelled
    ''' screen stops the rest, and an empty stack shows nothing.
    ''' </summary>
    Private Sub Exibir_Tela_Enviar_Email(Itens As Stack(Of View_Movimento_Resumo_NFe))

        If Itens.Count = 0 Then Exit Sub

        Dim Classe_NFe_Atual As New Classe_Movimento_NFe With {.Item_Selecionado = Itens.Pop}

        Dim Tela = New UC_Movimento_Enviar_Email_NFe(Grid_Raiz, Tela_Em_Si, Classe_NFe_Atual, Identificacao_Documento.Saida)

        AddHandler Tela.Unloaded, Sub()

                                      If Tela.Cancelado Then Exit Sub

                                      If Itens.Count > 0 Then
                                          Exibir_Tela_Enviar_Email(Itens)
                                      End If

                                  End Sub

        Modulo_Animacoes.Exibir_Tela(Tela, Grid_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub
#End Region

#Region "Informações"

    ''' <summary>
    ''' Opens the movement link screen for the sale whose info button was clicked in ListBox_Saidas,
    ''' remembering the button to refocus later.
    ''' </summary>
    Private Sub Botao_Informacoes_Click(sender As Object, e As RoutedEventArgs)

        If Not TypeOf e.OriginalSource Is System.Windows.Controls.Button Then Exit Sub

        _Ultimo_B_Info = e.OriginalSource

        Dim Item_Box = Arvore_Visual.Localiza_Visual_Parent(Of JaltaRioListBoxItem)(e.OriginalSource, Nothing)
        Dim Item = DirectCast(Item_Box.DataContext, View_Movimento_Entrega)

        _Tela_Info = New Tela_Link_Movimento(Item.Ordem_Movimento, True, False)

        Modulo_Animacoes.Exibir_Tela(_Tela_Info, Grid_Raiz, Tela_Em_Si,
                                     True, 300, 0, True, Nothing, Nothing, True, _Tela_Info.B_Voltar)

    End Sub

    Private Sub Tela_Info_Fechou() Handles _Tela_Info.Fechou_Tela

        _Ultimo_B_Info.Focus()

    End Sub

#End Region

#Region "Patio"

    ''' <summary>
    ''' A normal save covers every available vehicle and does not dispatch.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Gravar(Controlador.Lista_Veiculos_Disponiveis, False)
    End Sub

    Private _delayHelp As Ajuda_Tela_Entrega_Atraso
    Private Sub B_Ajuda_Atraso_Prevista_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Atraso_Prevista.MouseUp
        ' A new help popup is created only if none exists or the last one is closed, so repeated
        ' clicks do not open duplicates.
        If _delayHelp Is Nothing OrElse _delayHelp.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _delayHelp = New Ajuda_Tela_Entrega_Atraso
            _delayHelp.Mostrar(Me, B_Ajuda_Atraso_Prevista, Nothing)
        End If
    End Sub
#End Region

#Region "Botões Controle de Tela Inferior"
    ''' <summary>
    ''' After confirmation, hides this screen to return to the search screen, and resets _Iniciado.
    ''' </summary>
    Private Sub B_Buscar_Click(sender As Object, e As RoutedEventArgs) Handles B_Buscar.Click
        If Not Confirma_Fechar(B_Buscar) Then Exit Sub

        _Iniciado = False

        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        If Not Confirma_Fechar(B_Voltar) Then Exit Sub

        ' The host decides what to do on this event, such as removing the screen.
        RaiseEvent Tela_Fechou_Sem_Tela_Busca()

    End Sub

    Private Sub B_Imprimir_Click(sender As Object, e As RoutedEventArgs) Handles B_Imprimir.Click

        Dim Romaneio = New Classe_Romaneio_Relatorio
        ' The route report (Romaneio) is built for the same delivery key as the one on screen.
        Romaneio.Detalhe_Frete.Valor_Salvar = Controlador.Detalhe_Entrega.Valor_Salvar

        Dim Dlg As New NotifyingScreen(False, Romaneio)
        Modulo_Animacoes.Exibir_Tela(Dlg, Grid_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        AddHandler Dlg.Fechou_Tela, Sub() B_Imprimir.Focus()

    End Sub

#End Region

    ''' <summary>
    ''' Dispatches all available vehicles, but only if at least one sale in the delivery has a
    ''' transport assigned.
    ''' </summary>
    Private Sub B_Despachar_Todos_MouseUp(sender As Object, e As RoutedEventArgs) Handles B_Despachar_Todos.MouseUp

        If Not Controlador.Controlador_Entrega.Todas.Any(Function(S) S.Ordem_Transporte <> 0) Then
            Dialogo.Exibir(Grid_Raiz, Tela_Em_Si, "Atenção", "Não há Saídas atribuidas a esse Frete.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande_Automatico, Nothing, B_Despachar_Tipos, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Despachar_Veiculos(Controlador.Lista_Veiculos_Disponiveis)

    End Sub

    Private Sub B_Despachar_Selecionado_MoseuUp(sender As Object, e As RoutedEventArgs) Handles B_Despachar_Selecionado.MouseUp

        If Not Controlador.Controlador_Entrega.Todas.Any(Function(S) S.Ordem_Transporte <> 0) Then
            Dialogo.Exibir(Grid_Raiz, Tela_Em_Si, "Atenção", "Não há Saídas atribuidas a esse Frete.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande_Automatico, Nothing, B_Despachar_Tipos, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        If Me.ListBox_Capacidade.SelectedItem Is Nothing Then
            Dialogo.Exibir(Grid_Raiz, Tela_Em_Si, "Atenção", "Selecione ao menos um transporte para despachar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande_Automatico, Nothing, B_Despachar_Tipos, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Dim Veiculo_Selecionado = CType(Me.ListBox_Capacidade.SelectedItem, View_Transporte_Proprio)
        ' Wrapped in a one-element array so the same Despachar_Veiculos path handles a single
        ' vehicle.
        Despachar_Veiculos({Veiculo_Selecionado})

    End Sub

#Region "Tela Busca"

    ''' <summary>
    ''' Confere se todas as Saídas selecionadas possuem NF-e e então grava e despacha os transportes
    ''' </summary>
    Private Sub Atualiza_NFe_Concluido(Veiculos_Selecionados As IEnumerable(Of View_Transporte_Proprio), ex As Exception) Handles _Controlador.Atualiza_NFe_Concluido

        ' Raised by the controller after the NF-e refresh. UI work is posted to the dispatcher,
        ' and an error is shown only after the overlay has faded.
        If Not ex Is Nothing Then

            Me.Dispatcher.BeginInvoke(Sub()
                                          If Not _Espera_Circular Is Nothing Then
                                              Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 200, 0, True, Sub()
                                                                                                                Dim Dlg = New Dialogo(Grid_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande_Automatico, Nothing, B_Despachar_Tipos, False, "", True, False)
                                                                                                            End Sub, False, Nothing)
                                              _Espera_Circular = Nothing

                                          End If
                                      End Sub)

            Exit Sub
        Else
            For Each item In Controlador.Controlador_NFe.Lista_Selecionada
                ' A selected note with no fiscal document key (Nothing or 0) has not been issued.
                ' The first such note stops the save and dispatch and shows the reason.
                If item.Ordem_Documentos_Fiscais Is Nothing OrElse item.Ordem_Documentos_Fiscais = 0 Then
                    Me.Dispatcher.BeginInvoke(Sub()
                                                  Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 200, 0, True, Sub()
                                                                                                                    Dim Dlg = New Dialogo(Grid_Raiz, Tela_Em_Si, "Atenção", "É preciso emitir NF-e de todas as Saídas em transporte antes de despachar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande_Automatico, Nothing, B_Despachar_Tipos, False, "", True, False)
                                                                                                                End Sub, False, Nothing)
                                                  _Espera_Circular = Nothing
                                              End Sub)

                    Exit Sub
                End If
            Next

            ' Every selected note has a fiscal document, so the vehicles are saved and dispatched.
            ' The overlay still exists, so Gravar does not create another.
            Gravar(Veiculos_Selecionados, True)
        End If

    End Sub

    ''' <summary>
    ''' Opens the freight search with the typed text, showing Nome, Código and Estado and keying on
    ''' Codigo. The controller reports the choice through Detalhe_Entrega_ChaveChanged.
    ''' </summary>
    Private Sub Entrega_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Campo_Busca.Clicou_Lupa
        Controlador.Detalhe_Entrega.Selecionar(Grid_Raiz,
                                              Tela_Em_Si,
                                              "Fretes Próprios - Busca",
                                              B_Transfere_Saida_Veiculo,
                                              Nothing,
                                              Campo_Busca.Text,
                                              Nothing,
                                              Nothing,
                                              {"Nome", "Codigo", "Estado"},
                                              "Codigo",
                                              {"Nome", "Código", "Estado"},
                                              Nothing,
                                              New Thickness(),
                                              Nothing,
                                              False,
                                              False,
                                              Ambiente.Estilo_Borda_Fundo_Modulos.Modulos,
                                              Nothing,
                                              0,
                                              True,
                                              True,
                                              True,
                                              "")
    End Sub

    Private Sub Detalhe_Entrega_ChaveChanged() Handles _Controlador.Detalhe_Entrega_ChaveChanged

        ' The flag is cleared before Editar so that another key change raised while loading does
        ' not start a second load.
        If _Iniciado Then

            _Iniciado = False

            Editar(_Controlador.Detalhe_Entrega.Valor_Salvar, True, 0, False)

        End If

    End Sub

    ''' <summary>
    ''' Required by ITela_Edicao_Local; this screen sets focus in its completion handlers instead.
    ''' </summary>
    Private Sub Setar_Foco(Optional Valor_Localizar As Object = 0,
                           Optional Ignorar_Foco As Boolean = False) Implements ITela_Edicao_Local.Setar_Foco
    End Sub

    ''' <summary>
    ''' Ends the busy state of a search: hides the overlay, then focuses B_Voltar when standalone or
    ''' the search field otherwise. The field is cleared so the next Gravar creates a fresh overlay.
    ''' </summary>
    Private Sub Controlador_Pesquisas_Concluidas(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles _Controlador.Pesquisas_Concluidas

        Me.Dispatcher.BeginInvoke(Sub()
                                      If _Espera_Circular IsNot Nothing Then
                                          Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 200, 0, True, Sub()
                                                                                                            If _Abriu_Sem_Tela_Busca Then
                                                                                                                B_Voltar.Focus()
                                                                                                            Else
                                                                                                                Campo_Busca.Focus()
                                                                                                            End If
                                                                                                        End Sub, False, Nothing)

                                          _Espera_Circular = Nothing

                                      End If
                                  End Sub)

    End Sub

    ''' <summary>
    ''' Ends a save or dispatch. Errors are shown after the overlay fades. A successful dispatch
    ''' with fiscal modules and selected notes offers DANFE printing, with "Sim" as the default.
    ''' </summary>
    Private Sub Despacho_Concluido(ex As Exception, Despachou As Boolean) Handles _Controlador.Gravacao_Ou_Despacho_Concluido
        Me.Dispatcher.BeginInvoke(Sub()
                                      If Not ex Is Nothing Then
                                          Me.Dispatcher.BeginInvoke(Sub()
                                                                        If Not _Espera_Circular Is Nothing Then
                                                                            Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 200, 0, True, Sub()
                                                                                                                                              Dim Dlg = New Dialogo(Grid_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande_Automatico, Nothing, B_Despachar_Tipos, False, "", True, False)
                                                                                                                                          End Sub, False, Nothing)
                                                                            _Espera_Circular = Nothing

                                                                        End If
                                                                    End Sub)
                                      ElseIf Despachou AndAlso Filial_Atual.Instancia.Utilizo_Modulos_Fiscais AndAlso Controlador.Controlador_NFe.Lista_Selecionada.Count > 0 Then
                                          ' The notes of the sales dispatched, read before the dispatch, are
                                          ' offered for printing (Dialogo_Imprimir_Autorizadas).
                                          _Dialogo_Imprimir_Autorizadas = New Dialogo(Grid_Raiz, Tela_Em_Si, "Atenção", "Deseja imprimir o DANFE das NF-e autorizadas?", {"Sim", "Não"}, {"Estilo_Botao_Busca", "Estilo_Botao_Apagar"}, False, "Sim", Tamanhos_Dialogo_Modal.Grande_Automatico, Nothing, B_Despachar_Tipos, False, "", True, False)
                                      End If

                                  End Sub)

        ' Runs right away, outside the posted block, so the vehicle list is refreshed whether the
        ' save succeeded or failed.
        Controlador.Atualiza_Veiculos_Disponiveis()
    End Sub

#End Region

    ''' <summary>
    ''' Issues NF-e for all available vehicles, once at least one sale in the delivery has a
    ''' transport assigned.
    ''' </summary>
    Private Sub B_Emitir_NFe_Todos_MouseUp(sender As Object, e As RoutedEventArgs) Handles B_Emitir_NFe_Todos.MouseUp

        If Not Controlador.Controlador_Entrega.Todas.Any(Function(S) S.Ordem_Transporte <> 0) Then
            Dialogo.Exibir(Grid_Raiz, Tela_Em_Si, "Atenção", "Não há Saídas atribuidas a esse Frete.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande_Automatico, Nothing, B_Despachar_Tipos, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Emitir_NFe(Controlador.Lista_Veiculos_Disponiveis)

    End Sub

    Private Sub B_Emitir_NFe_Selecionado_MouseUp(sender As Object, e As RoutedEventArgs) Handles B_Emitir_NFe_Selecionado.MouseUp

        If Not Controlador.Controlador_Entrega.Todas.Any(Function(S) S.Ordem_Transporte <> 0) Then
            Dialogo.Exibir(Grid_Raiz, Tela_Em_Si, "Atenção", "Não há Saídas atribuidas a esse Frete.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande_Automatico, Nothing, B_Despachar_Tipos, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' A vehicle must be selected, so the NF-e covers only that vehicle's sales.
        If Me.ListBox_Capacidade.SelectedItem Is Nothing Then
            Dialogo.Exibir(Grid_Raiz, Tela_Em_Si, "Atenção", "Selecione ao menos um transporte para despachar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande_Automatico, Nothing, B_Despachar_Tipos, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Dim Veiculo_Selecionado = CType(Me.ListBox_Capacidade.SelectedItem, View_Transporte_Proprio)
        Emitir_NFe({Veiculo_Selecionado})

    End Sub

    ''' <summary>
    ''' Logs under the Vendas module with this screen's identifier and the current branch's Ordem.
    ''' </summary>
    Public Sub Grava_Log(Descricao As String, Tipo As Tipo_Log)
        Gravar_Log(Modulo_Log.Vendas, Tela_Enum, Tipo, Nivel_Log.Menos, Descricao, 0, 0, "", Filial_Atual.Instancia.Ordem, 0, False)
    End Sub

End Class
