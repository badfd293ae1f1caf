' Code-behind for a WPF control where card payments are entered into a card controller, listed in
' a grid and removed again, with card and client lookups and a warning when the controller reports
' a blocked card. The controller is the DataContext and holds all entered data, while this class
' routes input, focus and errors around it. Launching, by button or F12, shows a wait spinner,
' asks the controller to add the card, then hides the spinner and either shows the validation
' message on the matching field or moves focus to the next entry field. Dialogs, lookups and the
' spinner are all opened over the two grids passed to the constructor.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao
Imports S9_Funcoes

Partial Public Class CardBlockedScreen
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Raised with a ByRef argument so the host can write the amount into it; with no handler the
    ''' value stays 0.
    ''' </summary>
    Public Event Requisitar_Valor(ByRef Valor As Decimal)

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Host grid for dialogs, lookups and the wait spinner, used together with the grid below that
    ''' is disabled while they are open.
    ''' </summary>
    Private _Container_Raiz As Grid
    Private _Container_Desabilitar As Grid
    ''' <summary>
    ''' Created anew on each launch and hidden again at the end of Adicionar, so Adicionar relies on
    ''' the launch handler having set it.
    ''' </summary>
    Private _Espera_Circular As Espera_Circular
    Private _Controlador_Cartoes As Classe_Formas_Recebimento_Pagamento_Parcela_Cartao_v2
    Public ReadOnly Property Controlador_Cartoes As Classe_Formas_Recebimento_Pagamento_Parcela_Cartao_v2
        Get
            Return _Controlador_Cartoes
        End Get
    End Property
    ''' <summary>
    ''' WithEvents, so the Handles clause for Terminou_Pesquisa follows each new search screen
    ''' assigned to this field.
    ''' </summary>
    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    Private _Exibe_Cliente As Boolean = False
    Public Property Exibe_Cliente As Boolean
        Get
            Return _Exibe_Cliente
        End Get
        Set(value As Boolean)
            _Exibe_Cliente = value
            ' Notifies on every set, even when the value is unchanged.
            Envia_Propriedade_Alterada("Exibe_Cliente")
        End Set
    End Property
    Private _Exibe_Requisitar_Valor As Boolean = False
    Public Property Exibe_Requisitar_Valor As Boolean
        Get
            Return _Exibe_Requisitar_Valor
        End Get
        Set(value As Boolean)
            _Exibe_Requisitar_Valor = value
            Envia_Propriedade_Alterada("Exibe_Requisitar_Valor")
        End Set
    End Property
    Private _Campos_Habilitados As Boolean = True
    Public Property Campos_Habilitados As Boolean
        Get
            Return _Campos_Habilitados
        End Get
        Set(value As Boolean)
            _Campos_Habilitados = value
            Envia_Propriedade_Alterada("Campos_Habilitados")
        End Set
    End Property

    ''' <summary>
    ''' Both grids are kept and reused by every dialog, lookup and spinner opened from this control.
    ''' </summary>
    Public Sub New(Controlador As Classe_Formas_Recebimento_Pagamento_Parcela_Cartao_v2, Container_Raiz As Grid, Container_Desabilitar As Grid)

        InitializeComponent()

        _Container_Raiz = Container_Raiz
        _Container_Desabilitar = Container_Desabilitar

        ' Substituir_Controlador also attaches the blocked-card handler to the controller.
        Substituir_Controlador(Controlador)

        ' The remove button is bound to the controller given here.
        PART_Remover.DataContext = Controlador_Cartoes
    End Sub

    Private Sub Tratar_Evento_Cartao_Bloqueado()
        ' The controller may raise the blocked-card event off the UI thread, so the call is
        ' marshalled synchronously to the dispatcher before any UI is touched.
        If Application.Current.Dispatcher.CheckAccess() Then
            Mostrar_Mensagem_Cartao_Bloqueado()
        Else
            Application.Current.Dispatcher.Invoke(Sub() Mostrar_Mensagem_Cartao_Bloqueado())
        End If
    End Sub

    Private Async Sub Mostrar_Mensagem_Cartao_Bloqueado()
        ' The blocked-card warning from the screen's other file, focus back on the card field.
        Await Exibir_Dialogo_Confirmacao_Excluir()

    End Sub

    Public Sub Substituir_Controlador(Novo As Classe_Formas_Recebimento_Pagamento_Parcela_Cartao_v2)
        ' The handler is detached from the previous controller first, so a replaced controller no
        ' longer raises warnings on this screen.
        If _Controlador_Cartoes IsNot Nothing Then
            RemoveHandler _Controlador_Cartoes.Cartao_Atual_Bloqueado, AddressOf Tratar_Evento_Cartao_Bloqueado
        End If
        _Controlador_Cartoes = Novo
        If _Controlador_Cartoes IsNot Nothing Then
            AddHandler _Controlador_Cartoes.Cartao_Atual_Bloqueado, AddressOf Tratar_Evento_Cartao_Bloqueado
        End If
        ' Rebinding the DataContext makes the screen's bindings show the new controller's data.
        DataContext = Controlador_Cartoes
    End Sub

    Public Sub Envia_Propriedade_Alterada(Propriedade As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Propriedade))
    End Sub
    Private Sub Adicionar()
        ' An empty message at the end means the card was added; any caught exception leaves its
        ' text here for the dialog.
        Dim Msg_Antes As String = ""
        ' Focus returns to the launch button unless a validation error names a field mapped below.
        Dim Ctrl_Foco As Object = Button_Lancar_Parcelas_Cartoes
        Try
            ' The form is cleared only when adding succeeds, so on failure the user keeps what was
            ' typed.
            Controlador_Cartoes.Adicionar_Cartao(True)
            Controlador_Cartoes.Limpar_Propriedades()
        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            Msg_Antes = ex.Message
            Select Case ex.Nome_Campo
                Case "Valor"
                    Ctrl_Foco = TextBox_Valor
                Case "Número"
                    Ctrl_Foco = TextBox_Numero_Cartao
                Case "Cartão"
                    Ctrl_Foco = TextBox_Cartao_Cabecalho
                Case "Cliente"
                    Ctrl_Foco = TextBox_Cliente_Cabecalho
                Case Else
                    ' An unmapped field name skips the inline error but keeps the message, so the
                    ' dialog still shows it with focus back on the launch button.
                    Exit Try
            End Select
            ' Queued on the dispatcher so the field's inline error is set after this handler
            ' finishes; Ctrl_Foco is typed Object, so Mensagem_Erro is resolved at run time.
            Dispatcher.BeginInvoke(New UiCallback(Sub() Ctrl_Foco.Mensagem_Erro = Msg_Antes))
        Catch ex As Excecoes.Validacao.Campo_Incorreto
            Msg_Antes = ex.Message
            Select Case ex.Nome_Campo
                ' Both the names "Cartão" and "Cartão2" point to the card field, and both
                ' "Quantidade" and "Qtde." point to the installment count.
                Case "Cartão", "Cartão2"
                    Ctrl_Foco = TextBox_Cartao_Cabecalho
                Case "Quantidade", "Qtde."
                    Ctrl_Foco = TextBox_Quantidade_Parcelas
                Case Else
                    Exit Try
            End Select
            Dispatcher.BeginInvoke(New UiCallback(Sub() Ctrl_Foco.Mensagem_Erro = Msg_Antes))
        Catch ex As Excecoes.Validacao.Valor_Fora_Limites
            If ex.Campo = "Qtde." Then
                Ctrl_Foco = TextBox_Quantidade_Parcelas
                ' The queued callback reads Msg_Antes when it runs, so it sees the message
                ' assigned on the line after this block.
                Dispatcher.BeginInvoke(New UiCallback(Sub() Ctrl_Foco.Mensagem_Erro = Msg_Antes))
            End If
            Msg_Antes = ex.Message
        Catch ex As Exception
            Msg_Antes = ex.Message
        End Try

        ' The dialog or focus change runs only after the spinner has been hidden.
        Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 300, 0, True, Sub()
                                                                         If Msg_Antes <> "" Then
                                                                             Dialogo.Exibir(_Container_Raiz, _Container_Desabilitar, "Atenção", Msg_Antes, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.CEM, Nothing, CType(Ctrl_Foco, UIElement), Nothing, "", TextAlignment.Center, False, True, False)
                                                                         Else
                                                                             ' On success focus goes to the first entry field:
                                                                             ' the client field when the controller shows
                                                                             ' clients, otherwise the card field.
                                                                             If Controlador_Cartoes.Exibe_Cli_For Then
                                                                                 TextBox_Cliente_Cabecalho.Focus()
                                                                             Else
                                                                                 TextBox_Cartao_Cabecalho.Focus()
                                                                             End If
                                                                         End If
                                                                     End Sub, False, Nothing)
    End Sub

    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Cliente.Terminou_Pesquisa
        ' A cancelled search, or one that ends with no entity, leaves the client detail as it was.
        If Cancelado = False Then

            If Entidade_Selecionada Is Nothing Then
                Exit Sub
            End If

            Controlador_Cartoes.Detalhe_Cliente.Desabilita_Buscas = True
            ' The selected entity is cast to Cli_For, so the search must return Cli_For instances
            ' for these casts to succeed.
            Controlador_Cartoes.Detalhe_Cliente.Valor_Salvar = CType(Entidade_Selecionada, Cli_For).Ordem
            Controlador_Cartoes.Detalhe_Cliente.Valor_Chave = CType(Entidade_Selecionada, Cli_For).Codigo
            Controlador_Cartoes.Detalhe_Cliente.Valor_Detalhe = CType(Entidade_Selecionada, Cli_For).Nome
            Controlador_Cartoes.Detalhe_Cliente.Desabilita_Buscas = False

        End If
    End Sub

    Private Sub TextBox_Cliente_Cabecalho_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles TextBox_Cliente_Cabecalho.Clicou_Lupa

        ' The three result templates the search screen can switch between, from simple to
        ' complete.
        Dim Itens_Busca As String() = New String(2) {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}

        ' A new search screen is built on every magnifier click and replaces the previous one in
        ' the field.
        _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Clientes e Fornecedores - Busca",
                                                                                                                    Itens_Busca, "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro", "Nome", New CustomerSupplierSearchFilterView, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Todas, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        ' Switching to the complete template turns on photo lookup and runs the search again so
        ' the results include photos.
        AddHandler _Pesquisa_Cliente.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                           If Nome_Template = "Busca_Completa_CliFor" Then
                                                               _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = True
                                                               _Pesquisa_Cliente.Buscar_Clicou_Lupa()
                                                           End If
                                                       End Sub

        _Pesquisa_Cliente.Abrir_Selecao(_Container_Raiz, _Container_Desabilitar, TextBox_Cartao_Cabecalho, TextBox_Cliente_Cabecalho.Text, Nothing, TextBox_Cliente_Cabecalho, False, True, True, True, True)
    End Sub

    Private Sub Button_Lancar_Parcelas_Cartoes_Click() Handles Button_Lancar_Parcelas_Cartoes.Click
        _Espera_Circular = New Espera_Circular()
        Modulo_Animacoes.Exibir_Tela(_Espera_Circular, _Container_Raiz, _Container_Desabilitar, True, 300, 0, True, Nothing, Nothing, True, Nothing)
        Adicionar()
    End Sub

    Private Sub PART_Remover_Click(sender As Object, e As RoutedEventArgs) Handles PART_Remover.Click

        ' Removing with nothing selected only shows a notice, and nothing is removed.
        If DataGrid_Cartoes.SelectedItems.Count = 0 Then
            Dialogo.Exibir(_Container_Raiz, _Container_Desabilitar, "Remover", "Selecione ao menos um cartão para remover.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.CEM, Nothing, PART_Remover, Nothing, "", TextAlignment.Center, False, True, False)
        Else
            ' The confirmation defaults to "Não", so dismissing it keeps the cards.
            Dim Dialogo = New Dialogo(_Container_Raiz, _Container_Desabilitar,
                "Remover",
                "Deseja realmente remover o(s) cartão(ões) selecionado(s)?",
                New String() {"Sim", "Não"},
                New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.CEM, Nothing, PART_Remover, False, "", True, False)

            AddHandler Dialogo.Dialogo_Concluido, Sub(d, args)
                                                      If d.Botao_Selecionado = "Não" Then
                                                          Exit Sub
                                                      End If
                                                      ' Only the rows selected in the grid are passed to
                                                      ' the controller for removal.
                                                      Controlador_Cartoes.Remove_Cartoes(DataGrid_Cartoes.SelectedItems.Cast(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2))

                                                      Dim B_Update As BindingExpression = DataGrid_Cartoes.GetBindingExpression(ItemsControl.ItemsSourceProperty)
                                                      ' Forces the grid to re-read its ItemsSource from
                                                      ' the binding so removed rows disappear.
                                                      B_Update.UpdateTarget()

                                                      ' When the last card is gone the remove button is no
                                                      ' longer a useful focus target, so focus goes back
                                                      ' to the first entry field instead.
                                                      If Controlador_Cartoes.Lista_Formas_Contas.Count = 0 Then
                                                          If Controlador_Cartoes.Exibe_Cli_For Then
                                                              d.Retorno_Foco = TextBox_Cliente_Cabecalho
                                                          Else
                                                              d.Retorno_Foco = TextBox_Cartao_Cabecalho
                                                          End If
                                                      End If
                                                  End Sub
        End If
    End Sub

    Private Sub B_Total_Cartao_Click(sender As Object, e As RoutedEventArgs) Handles B_Total_Cartao.Click
        Dim Valor As Decimal
        ' The host fills Valor through the ByRef argument; for example, a handler that sets it to
        ' 150.00 puts 150.00 into the controller's Valor.
        RaiseEvent Requisitar_Valor(Valor)

        Controlador_Cartoes.Valor = Valor

        B_Total_Cartao.Focus()
    End Sub

    Private Sub TextBox_Cartao_Cabecalho_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles TextBox_Cartao_Cabecalho.Clicou_Lupa
        ' The lookup lists only cards whose Inativo is False, showing code, name and brand in
        ' columns 60, 180 and 180 wide.
        Controlador_Cartoes.Detalhe_Cartao.Selecionar(_Container_Raiz, _Container_Desabilitar, "Cartões - Busca", TextBox_Numero_Cartao, Nothing, TextBox_Cartao_Cabecalho.Text, Function(F) F.Inativo = False, Nothing,
                                                        {"Codigo", "Nome", "Nome_Bandeira"},
                                                        "", {"Código", "Nome", "Bandeira"}, {60, 180, 180}, Nothing,
                                                        TextBox_Cartao_Cabecalho, False, True, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
    End Sub
    Private Sub UC_Rec_Cartoes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Dim Alt As Boolean = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Alt) = ModifierKeys.Alt)
        Dim Ctrl As Boolean = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control)
        ' While Alt is held WPF reports Key.System and puts the real key in SystemKey, so this
        ' picks the key actually pressed.
        Dim Chave As Key = If(e.Key = Key.System, e.SystemKey, e.Key)

        ' F12 acts only with neither Ctrl nor Alt held.
        If Ctrl = False And Alt = False Then
            Select Case Chave
                Case Key.F12
                    e.Handled = True
                    ' When the button is disabled F12 is still marked handled but does nothing;
                    ' otherwise focus moves to the button before the launch, as with a click.
                    If Button_Lancar_Parcelas_Cartoes.IsEnabled Then
                        Button_Lancar_Parcelas_Cartoes.Focus()
                        Button_Lancar_Parcelas_Cartoes_Click()
                    End If
            End Select
        End If
    End Sub
    Private Sub DataGrid_Cartoes_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles DataGrid_Cartoes.IsVisibleChanged
        ' Focus goes to the card field whenever the grid becomes hidden.
        If DataGrid_Cartoes.IsVisible = False Then
            TextBox_Cartao_Cabecalho.Focus()
        End If
    End Sub
    Private Sub Toggle_TEF_KeyDown(sender As Object, e As KeyEventArgs) Handles Toggle_TEF.KeyDown
    End Sub
End Class
