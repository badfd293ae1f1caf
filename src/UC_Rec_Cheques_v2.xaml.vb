' WPF user control for entering received cheques, with all the real work handed to the controller
' that the constructor receives and sets as the DataContext, so the XAML bindings read and write
' that controller directly. The user can add cheques with the launch button or F12, read one from
' a barcode, remove selected rows from the grid, or rebuild the list by dividing a requested total
' by the price table. Client and bank are picked through search screens that write code, order and
' name into the controller's detail objects. Every dialog, search and waiting screen opens inside
' the two grids given to the constructor. Client and bank values whose labels are pinned are
' carried across the reset that follows each added cheque.
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports System.ComponentModel
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports JaltaRioControls

Public Class ChequeReceiptControl
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on _Pesquisa_Cliente_Terminou_Pesquisa follows
    ''' whichever search screen was assigned last; each client lupa click replaces it with a new
    ''' instance.
    ''' </summary>
    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

    Private _Menu_Pai As JaltaRioMenu_Principal = Nothing

    ''' <summary>
    ''' Host grid for every overlay this control opens: dialogs, search screens, the info screen and
    ''' the waiting spinner.
    ''' </summary>
    Private _Container As System.Windows.Controls.Grid
    Private _Container_Desabilitar As System.Windows.Controls.Grid

    ''' <summary>
    ''' Set only through Substituir_Controlador, which also makes it the DataContext; every other
    ''' member reads it from here.
    ''' </summary>
    Private _Controlador_Cheques As Classe_Formas_Recebimento_Pagamento_Parcela_Cheque_v2

    Public ReadOnly Property Controlador_Cheques As Classe_Formas_Recebimento_Pagamento_Parcela_Cheque_v2
        Get
            Return Me._Controlador_Cheques
        End Get
    End Property

#Region "Propriedades Públicas"

    ''' <summary>
    ''' The handler fills Valor by reference; B_Total_Cheques_Click starts it at 0, so with no
    ''' handler attached the controller's total becomes 0.
    ''' </summary>
    Public Event Requisitar_Valor(ByRef Valor As Decimal)

    Private _Exibe_Parcelamento As Boolean
    Private _Exibe_Requisitar_Valor As Boolean = True
    Private _Exibe_Codigo_Barras_Divisao As Boolean
    Private _Campos_Habilitados As Boolean = True

    Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Public Property Exibe_Parcelamento As Boolean
        Get
            Return Me._Exibe_Parcelamento
        End Get
        Set(value As Boolean)
            ' PropertyChanged is raised only when the value really changes, so bindings are not
            ' refreshed for repeated identical sets.
            If Me._Exibe_Parcelamento <> value Then
                Me._Exibe_Parcelamento = value
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Exibe_Parcelamento"))
            End If
        End Set
    End Property

    Public Property Exibe_Requisitar_Valor As Boolean
        Get
            Return Me._Exibe_Requisitar_Valor
        End Get
        Set(value As Boolean)
            If Me._Exibe_Requisitar_Valor <> value Then
                Me._Exibe_Requisitar_Valor = value
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Exibe_Requisitar_Valor"))
            End If
        End Set
    End Property


    Public Property Exibe_Codigo_Barras_Divisao As Boolean
        Get
            Return Me._Exibe_Codigo_Barras_Divisao
        End Get
        Set(value As Boolean)
            ' Unlike Exibe_Parcelamento and Exibe_Requisitar_Valor, this setter raises
            ' PropertyChanged on every assignment, including one with an unchanged value.
            Me._Exibe_Codigo_Barras_Divisao = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Exibe_Codigo_Barras_Divisao"))
        End Set
    End Property

    Public Property Campos_Habilitados As Boolean
        Get
            Return Me._Campos_Habilitados
        End Get
        Set(value As Boolean)
            Me._Campos_Habilitados = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Campos_Habilitados"))
        End Set
    End Property
#End Region
#Region "Construtores"
    Public Sub New(ByVal Controlador As Classe_Formas_Recebimento_Pagamento_Parcela_Cheque_v2, ByVal Container As System.Windows.Controls.Grid, ByVal Container_Desabilitar As System.Windows.Controls.Grid, ByVal Menu_Pai As JaltaRioMenu_Principal)

        InitializeComponent()
        _Menu_Pai = Menu_Pai
        Me._Container = Container
        Me._Container_Desabilitar = Container_Desabilitar

        ' Assigns the controller and sets it as DataContext in one step, so bindings resolve
        ' against it from the moment the control is built.
        Me.Substituir_Controlador(Controlador)


    End Sub
#End Region

#Region "Outros Eventos"


    Private Sub JaltaRioDataGridColuna_Botao_Botao_Clicado(ByVal Sender As Object, ByVal e As Botao_Clicado_EventArgs)

        Dim Conta As Financeiro_Formas_Recebimento_Pagamento_Contas_v2
        Conta = e.Item

        Dim Tela_Informacoes_CliFor As Tela_Informacoes
        ' Opens the client/supplier info screen for the row whose button was clicked, using that
        ' account's Ordem_Cli_For and the clicked element as its anchor.
        Tela_Informacoes_CliFor = New Tela_Informacoes(Conta.Ordem_Cli_For, Sender, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro)

        Modulo_Animacoes.Exibir_Tela(Tela_Informacoes_CliFor, Me._Container, Me._Container_Desabilitar, True, 200, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    Private Sub Button_Lancar_Parcelas_Click() Handles Button_Lancar_Parcelas.Click
        Adicionar()
    End Sub

    Private Sub TextBox_Banco_Cabecalho_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles TextBox_Banco_Cabecalho.Clicou_Lupa
        ' Passes the bank field's current text as the starting search, so whatever the user
        ' already typed filters the bank list.
        Me._Controlador_Cheques.Detalhe_Banco.Selecionar(Me._Container, Me._Container_Desabilitar, "Bancos - Busca", TextBox_Agencia, Nothing, Me.TextBox_Banco_Cabecalho.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Me.TextBox_Banco_Cabecalho, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
        Me.TextBox_Banco_Cabecalho.Reseta_7_Segundos()
    End Sub

    Private Sub TextBox_Leitura_Cheques_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles TextBox_Leitura_Cheques.KeyUp
        ' Enter triggers a read only while the read button is enabled, so the key obeys the same
        ' rule as the button.
        If e.Key = Key.Return And Me.Button_Leitura_Cheques.IsEnabled Then
            ' Pushes the typed text into the bound source first, so the controller reads the
            ' barcode as it is now and not as it was at the last binding update.
            CType(Me.TextBox_Leitura_Cheques, JaltaRioControls.JaltaRioTextBox).GetBindingExpression(TextBox.TextProperty).UpdateSource()
            Me.Button_Leitura_Cheques_Click()
        End If
    End Sub

    Private Sub PART_Remover_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles PART_Remover.Click

        ' With nothing selected, only a warning is shown and the confirmation dialog never opens.
        If Me.DataGrid_Cheques.SelectedItems.Count = 0 Then
            Call Dialogo.Exibir(Me._Container, Me._Container_Desabilitar, "Atenção", "Selecione ao menos um cheque para remover.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Maior, Nothing, Me.PART_Remover, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If


        Dim Dialogo_Remocao As Dialogo
        Dialogo_Remocao = New Dialogo(Me._Container, Me._Container_Desabilitar, "Remover", "Deseja realmente remover o(s) cheque(s) selecionado(s)?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Maior, Nothing, Me.PART_Remover, False, "", True, False)
        AddHandler Dialogo_Remocao.Dialogo_Concluido,
           Sub(d As Dialogo, args As Dialogo_Concluido_EventArgs)
               ' The "Não" button, which is also the dialog's default choice, leaves the list
               ' untouched.
               If d.Botao_Selecionado = "Não" Then Exit Sub
               Me.Controlador_Cheques.Remover_Cheques(Me.DataGrid_Cheques.SelectedItems.Cast(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2))
               ' Forces the grid to re-read its ItemsSource so the removed rows disappear from the
               ' screen.
               Me.DataGrid_Cheques.GetBindingExpression(ItemsControl.ItemsSourceProperty).UpdateTarget()
               ' Once the list is empty, focus goes back to the first entry field: the client
               ' field when it is visible, the cheque number field otherwise.
               If Me._Controlador_Cheques.Lista_Formas_Contas.Count = 0 Then
                   If Me.TextBox_Cliente_Cabecalho.Visibility = Windows.Visibility.Visible Then
                       d.Retorno_Foco = Me.TextBox_Cliente_Cabecalho
                   Else
                       d.Retorno_Foco = Me.TextBox_Cheque
                   End If
               End If
           End Sub
    End Sub


    Private Sub B_Total_Cheques_Click() Handles B_Total_Cheques.Click

        ' Starts at 0 and is passed ByRef; for example, a handler setting it to 1500.00 makes the
        ' controller's Valor 1500.00, and with no handler it stays 0.
        Dim Valor As Decimal = 0.00
        RaiseEvent Requisitar_Valor(Valor)
        Me._Controlador_Cheques.Valor = Valor

        Me.B_Total_Cheques.Focus()
    End Sub

    Private Sub TextBox_Cliente_Cabecalho_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles TextBox_Cliente_Cabecalho.Clicou_Lupa

        Me._Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Clientes - Busca", {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro", "Nome",
                                                                                                                              New CustomerSupplierSearchFilterView(), Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False,
                                                                                                                              Ambiente.Versao_Shop.Todas, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        ' Photo search is turned on only while the full layout is active, and this handler keeps
        ' it in step whenever the user switches template.
        AddHandler Me._Pesquisa_Cliente.Alterou_Template, Sub(send As Object, Nome_Template As String) Me._Pesquisa_Cliente.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"

        ' Sets the same flag for the layout the screen opens with, since the handler above fires
        ' only on later changes.
        Me._Pesquisa_Cliente.Controlador.Pesquisar_Fotos = Me._Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor"
        ' The filter is cleared and then restricted to active records of the client type, so every
        ' other type is excluded.
        With Me._Pesquisa_Cliente.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Tipo_Cliente = True
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = False
            .Tipo_Funcionario = False
            .Ativo = True
        End With
        ' The search screen is made at least as large as this control so it covers it.
        Me._Pesquisa_Cliente.MinHeight = Me.ActualHeight
        Me._Pesquisa_Cliente.MinWidth = Me.ActualWidth

        Me._Pesquisa_Cliente.Abrir_Selecao(Me._Container, Me._Container_Desabilitar, Me.Button_Lancar_Parcelas, Me.TextBox_Cliente_Cabecalho.Text, New Thickness(30, 25, 30, 25), Me.TextBox_Cliente_Cabecalho, False, False, True, True, True)

        Me.TextBox_Cliente_Cabecalho.Reseta_7_Segundos()

    End Sub

    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Cliente.Terminou_Pesquisa

        ' A cancelled search leaves the controller's client details as they were.
        If Cancelado = True Then Exit Sub

        ' Desabilita_Buscas is set around the three writes and cleared afterwards, the same
        ' pattern used in Retorna_Dados_Persistentes; the selected entity is read as a Cli_For for
        ' its Codigo, Ordem and Nome.
        Me._Controlador_Cheques.Detalhe_Cliente.Desabilita_Buscas = True
        Me._Controlador_Cheques.Detalhe_Cliente.Valor_Chave = CType(Entidade_Selecionada, Cli_For).Codigo
        Me._Controlador_Cheques.Detalhe_Cliente.Valor_Salvar = CType(Entidade_Selecionada, Cli_For).Ordem
        Me._Controlador_Cheques.Detalhe_Cliente.Valor_Detalhe = CType(Entidade_Selecionada, Cli_For).Nome
        Me._Controlador_Cheques.Detalhe_Cliente.Desabilita_Buscas = False


    End Sub

    Private Sub Button_Leitura_Cheques_Click() Handles Button_Leitura_Cheques.Click

        ' On a failed read the warning is shown both on the text box and in a dialog, and the
        ' barcode text is kept so the user can correct it.
        If Me._Controlador_Cheques.Ler_Codigo_Barras_Cheque() = False Then
            TextBox_Leitura_Cheques.Mensagem_Atencao = "O código de barras do cheque não foi lido corretamente."
            Dialogo.Exibir(Me._Container, Me._Container_Desabilitar, "Atenção", TextBox_Leitura_Cheques.Mensagem_Atencao, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Maior, Nothing, Me.TextBox_Leitura_Cheques, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If
        ' Cleared only after a successful read, leaving the field ready for the next cheque.
        Me._Controlador_Cheques.Codigo_Barras = ""
    End Sub


#End Region

    Private Sub UC_Rec_Cheques_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        Dim Alt As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Alt) = ModifierKeys.Alt
        Dim Ctrl As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control
        ' With Alt held, WPF reports Key.System and puts the real key in SystemKey, so this picks
        ' the key the user actually pressed.
        Dim Tecla As Key = If(e.Key = Key.System, e.SystemKey, e.Key)


        If Ctrl = False And Alt = False Then
            Select Case Tecla
                Case Key.F12
                    ' F12 is marked handled even when the launch button is disabled, so the key
                    ' does nothing else in that case.
                    e.Handled = True
                    If Me.Button_Lancar_Parcelas.IsEnabled = True Then
                        Me.Button_Lancar_Parcelas.Focus()
                        ' Focuses the button before launching, so a dialog that returns focus to
                        ' Button_Lancar_Parcelas lands on a visible, focused control.
                        Me.Button_Lancar_Parcelas_Click()
                    End If
            End Select
        End If


    End Sub

    Private Sub DataGrid_Cheques_IsVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles DataGrid_Cheques.IsVisibleChanged
        ' When the grid is hidden, focus moves to the bank field so the user can keep typing.
        If Me.DataGrid_Cheques.IsVisible = False Then
            Me.TextBox_Banco_Cabecalho.Focus()
        End If

    End Sub

    Private Sub Button_Divisao_Tabela_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Button_Divisao_Tabela.Click
        Dim Campo As Control

        Dim _Espera_Circular As New Espera_Circular

        Try

            Modulo_Animacoes.Exibir_Tela(_Espera_Circular, Me._Container, Me._Container_Desabilitar, True, 300, 0, True, Nothing, Nothing, True, Nothing)

            ' The list is emptied before the total is requested, so the division always starts
            ' from an empty list.
            Me.Controlador_Cheques.Lista_Formas_Contas.Clear()
            Me.B_Total_Cheques_Click()

            ' With a total of 0 or less nothing is divided and the list stays empty; for example,
            ' a requested 0.00 leaves just the spinner shown and hidden.
            If Me.Controlador_Cheques.Valor > 0 Then
                Me._Controlador_Cheques.Dividir_Pela_Tabela_Preco()
            End If

            ' Hidden here only on success; on an exception, each dialog's callback hides the
            ' spinner once the dialog is closed.
            Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 300, 0, True, Nothing, False, Nothing)

        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco

            ' Focus returns to the bank field for any missing required field, but the field's own
            ' error text is set only when the missing field is "Banco".
            Campo = Me.TextBox_Banco_Cabecalho
            If ex.Nome_Campo = "Banco" Then
                Me.TextBox_Banco_Cabecalho.Mensagem_Erro = ex.Message
            End If
            Call Dialogo.Exibir(Me._Container, Me._Container_Desabilitar, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Maior, Nothing, Campo, New Dialogo.CallBack_Opcional(Sub() Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 300, 0, True, Nothing, False, Nothing)), "", TextAlignment.Center, False, True, False)
        Catch ex As Exception

            Call Dialogo.Exibir(Me._Container, Me._Container_Desabilitar, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Maior, Nothing, Nothing, New Dialogo.CallBack_Opcional(Sub() Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 300, 0, True, Nothing, False, Nothing)), "", TextAlignment.Center, False, True, False)
        End Try

    End Sub


#Region "Métodos Públicos"

    Public Sub Substituir_Controlador(ByVal Novo As Classe_Formas_Recebimento_Pagamento_Parcela_Cheque_v2)
        ' Can be called after construction to swap controllers; setting DataContext moves every
        ' binding onto the new one at once.
        Me._Controlador_Cheques = Novo
        Me.DataContext = Me._Controlador_Cheques
    End Sub

    ''' <summary>
    ''' Values saved by Guarda_Dados_Persistentes and written back by Retorna_Dados_Persistentes;
    ''' each group is touched only while its label is pinned.
    ''' </summary>
    Dim _Ordem_Cliente As Integer
    Dim _Codigo_Cliente As Long
    Dim _Nome_Cliente As String

    Dim _Ordem_Banco As Integer
    Dim _Codigo_Banco As Integer
    Dim _Nome_Banco As String


    Public Sub Guarda_Dados_Persistentes()
        ' Only pinned groups are saved; the saved values of an unpinned group stay as they were.
        If Me.Label_Cliente.Pinado = True Then
            Me._Ordem_Cliente = CType(Me.Controlador_Cheques.Detalhe_Cliente.Valor_Salvar, Integer)
            Me._Codigo_Cliente = CType(Me.Controlador_Cheques.Detalhe_Cliente.Valor_Chave, Long)
            Me._Nome_Cliente = CType(Me.Controlador_Cheques.Detalhe_Cliente.Valor_Detalhe, String)
        End If

        If Me.Label_Banco.Pinado = True Then
            Me._Ordem_Banco = CType(Me.Controlador_Cheques.Detalhe_Banco.Valor_Salvar, Integer)
            Me._Codigo_Banco = CType(Me.Controlador_Cheques.Detalhe_Banco.Valor_Chave, Integer)
            Me._Nome_Banco = CType(Me.Controlador_Cheques.Detalhe_Banco.Valor_Detalhe, String)
        End If
    End Sub

    Public Sub Retorna_Dados_Persistentes()
        ' Pinned state is read again here, so a label unpinned between the two calls is not
        ' restored.
        If Me.Label_Cliente.Pinado = True Then
            Me.Controlador_Cheques.Detalhe_Cliente.Desabilita_Buscas = True
            Me.Controlador_Cheques.Detalhe_Cliente.Valor_Salvar = Me._Ordem_Cliente
            Me.Controlador_Cheques.Detalhe_Cliente.Valor_Chave = Me._Codigo_Cliente
            Me.Controlador_Cheques.Detalhe_Cliente.Valor_Detalhe = Me._Nome_Cliente
            Me.Controlador_Cheques.Detalhe_Cliente.Desabilita_Buscas = False
        End If

        If Me.Label_Banco.Pinado = True Then
            Me.Controlador_Cheques.Detalhe_Banco.Desabilita_Buscas = True
            Me.Controlador_Cheques.Detalhe_Banco.Valor_Salvar = Me._Ordem_Banco
            Me.Controlador_Cheques.Detalhe_Banco.Valor_Chave = Me._Codigo_Banco
            Me.Controlador_Cheques.Detalhe_Banco.Valor_Detalhe = Me._Nome_Banco
            Me.Controlador_Cheques.Detalhe_Banco.Desabilita_Buscas = False

        End If

    End Sub

#End Region

#Region "Métodos Privados"

    Private Sub Adicionar()
        Dim Mensagem_Erro As String = ""
        Dim Campo As Object

        ' Clears earlier error messages on the controls before validating again.
        S9_Funcoes.Funcoes.Limpa_Mensagens_Erro(Me)

        ' Default focus target for the error dialog, kept when an exception names a field with no
        ' matching control.
        Campo = Me.Button_Lancar_Parcelas

        Dim Data_Servidor As Date

        ' The date comes from the database server and not the local clock, and it is fetched
        ' before the Try, so an error here is not caught by the handlers below.
        Data_Servidor = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID).MSSQL_GetDate

        Try
            If Me.Controlador_Cheques.Data_Inicial.HasValue Then
                ' Only the date part is compared; for example, a start date of yesterday asks for
                ' confirmation, while a start date of today goes straight to adding.
                If Me.Controlador_Cheques.Data_Inicial.Value < Data_Servidor.Date Then

                    Dim resposta_data As String = ""
                    resposta_data = "Você está fazendo um lançamento de cheque com data inferior a atual." & vbNewLine
                    resposta_data &= "Esse lançamento pode estar errado." & vbNewLine
                    resposta_data &= "Deseja continuar?"
                    Dim escolha_data As String = Dialogo_Modal.Mostrar("Atenção", resposta_data, Me.DatePicker_Data_Inicial, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", 1)
                    If escolha_data = "Não" Then
                        Me.DatePicker_Data_Inicial.Focus()
                        ' Leaves before the Mensagem_Erro check below, so declining shows no
                        ' dialog and moves no other focus.
                        Exit Sub
                    End If
                End If
            End If
            Me._Controlador_Cheques.Adicionar_Cheque()

            ' Pinned client and bank values are saved before Data_Inicial is cleared and written
            ' back after, so pinned fields end up holding their values from before the reset.
            Me.Guarda_Dados_Persistentes()
            Me._Controlador_Cheques.Data_Inicial = Nothing
            Me.Retorna_Dados_Persistentes()

        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco

            Mensagem_Erro = ex.Message

            If ex.Nome_Campo = "Valor" Then
                Campo = Me.TextBox_Valor
            ElseIf ex.Nome_Campo = "Cliente" Then
                Campo = Me.TextBox_Cliente_Cabecalho
            ElseIf ex.Nome_Campo = "Número" Then
                Campo = Me.TextBox_Cheque
            ElseIf ex.Nome_Campo = "Banco" Then
                Campo = Me.TextBox_Banco_Cabecalho
            ElseIf ex.Nome_Campo = "Intervalo" Then
                Campo = Me.TextBox_Intervalo
            ElseIf ex.Nome_Campo = "Tipo de Intervalo" Then
                Campo = Me.ComboBox_Tipo_Intervalo
            ElseIf ex.Nome_Campo = "Data" Then
                Campo = Me.DatePicker_Data_Inicial
            Else
                ' A field name with no matching control skips the inline message, but
                ' Mensagem_Erro is already set, so the dialog below still appears, focusing the
                ' launch button.
                Exit Try
            End If

            ' Queued on the dispatcher so the field's error text is set after the current handling
            ' ends; Campo is an Object, so the Mensagem_Erro property is set late-bound.
            Me.Dispatcher.BeginInvoke(New UiCallback(Sub() Campo.Mensagem_Erro = Mensagem_Erro))

        Catch ex As Excecoes.Validacao.Campo_Incorreto

            Mensagem_Erro = ex.Message
            If ex.Nome_Campo = "Valor" Then
                Campo = Me.TextBox_Valor
            ElseIf ex.Nome_Campo = "Qtde." Then
                Campo = Me.TextBox_Quantidade_Parcelas
            Else
                Exit Try
            End If
            Me.Dispatcher.BeginInvoke(New UiCallback(Sub() Campo.Mensagem_Erro = Mensagem_Erro))

        Catch ex As Excecoes.Validacao.Valor_Fora_Limites

            Mensagem_Erro = ex.Message
            If ex.Campo = "Qtde." Then
                Campo = Me.TextBox_Quantidade_Parcelas
            Else
                Exit Try
            End If
            Me.Dispatcher.BeginInvoke(New UiCallback(Sub() Campo.Mensagem_Erro = Mensagem_Erro))

        Catch ex As Excecoes.Validacao.Periodo_Acima_Limites

            Mensagem_Erro = ex.Message
            If ex.Campo = "Intervalo" Then
                Campo = Me.TextBox_Intervalo
            Else
                Exit Try
            End If
            Me.Dispatcher.BeginInvoke(New UiCallback(Sub() Campo.Mensagem_Erro = Mensagem_Erro))

        Catch ex As Exception

            ' Any other error shows only the dialog, with focus returning to the launch button.
            Mensagem_Erro = ex.Message

        End Try

        If Mensagem_Erro <> "" Then
            Call Dialogo.Exibir(Me._Container, Me._Container_Desabilitar, "Atenção", Mensagem_Erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Maior, Nothing, Campo, Nothing, "", TextAlignment.Center, False, True, False)
        Else
            ' After a successful add, focus goes to the first field of the next cheque, which is
            ' the client field only when client cheques are allowed.
            If Me.Controlador_Cheques.Permite_Cheque_Cliente Then
                Me.TextBox_Cliente_Cabecalho.Focus()
            Else
                Me.TextBox_Banco_Cabecalho.Focus()
            End If
        End If

    End Sub


    Private Sub DataGrid_Cheques_Alterou_Ordenacao(coluna As Object, e As Alterou_OrdenacaoEventArgs) Handles DataGrid_Cheques.Alterou_Ordenacao

        ' Only template columns are affected; other column types keep their templates.
        If TypeOf e.Coluna Is JaltaRioDataGridColuna_Template Then
            Dim Coluna_Template As JaltaRioDataGridColuna_Template
            Coluna_Template = CType(e.Coluna, JaltaRioDataGridColuna_Template) 'Pois a referencia // "e" está dessa forma.

            ' Sorting by bank code shows the template that highlights the code, and sorting by any
            ' other member shows the one that highlights the name.
            If e.SortMemberPath = "Codigo_Banco" Then
                Coluna_Template.CellTemplate = Me.FindResource("Template_Conta_Destaque_Codigo")
            Else
                Coluna_Template.CellTemplate = Me.FindResource("Template_Conta_Destaque_Nome")
            End If
        End If
    End Sub

    Private Sub TextBox_Cheque_PreviewTextInput(ByVal sender As Object, ByVal e As System.Windows.Input.TextCompositionEventArgs) Handles TextBox_Cheque.PreviewTextInput
        ' When Verifica_Tecla_Integer returns "" for the typed text, marking the event handled
        ' stops that text from reaching the cheque number box.
        If S9_Funcoes.Funcoes.Verifica_Tecla_Integer(e.Text, False) = "" Then
            e.Handled = True
        End If
    End Sub
#End Region

    Private _Ajuda_Leitura_Cheque As Ajuda_Leitura_Cheque
    Private Sub B_Ajuda_Leitura_Cheque_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Leitura_Cheque.MouseUp
        ' A new help popup is created only when none exists or the last one is closed, so repeated
        ' clicks never stack popups.
        If _Ajuda_Leitura_Cheque Is Nothing OrElse _Ajuda_Leitura_Cheque.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            _Ajuda_Leitura_Cheque = New Ajuda_Leitura_Cheque
            _Ajuda_Leitura_Cheque.Mostrar(Me, B_Ajuda_Leitura_Cheque)
        End If
    End Sub

    Private _Ajuda_Tela_Cheque As Ajuda_Tela_Cheque
    Private Sub B_Ajuda_Tela_Cheque_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Tela_Cheque.MouseUp
        ' Same rule as the cheque-reading help: one open screen-help popup at a time, and a fresh
        ' instance each time it is reopened.
        If _Ajuda_Tela_Cheque Is Nothing OrElse _Ajuda_Tela_Cheque.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            _Ajuda_Tela_Cheque = New Ajuda_Tela_Cheque
            _Ajuda_Tela_Cheque.Mostrar(Me, B_Ajuda_Tela_Cheque)
        End If
    End Sub

End Class
