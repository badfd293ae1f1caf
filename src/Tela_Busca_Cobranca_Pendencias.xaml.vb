' Provides a WPF screen that searches collection (cobrança) records through a
' Classe_Cobranca_Manutencao controller, which owns the filter, the step combo loading and the
' search. The constructor sets the controller's default filter for the requested search kind,
' raises one search flag, hides the columns that kind does not use, and finally binds the
' controller as DataContext. Buttons and the F11, F5 and Escape keys then drive the search,
' clearing and closing. Row buttons open linked detail screens over this one. Printing and
' spreadsheet export share one handler that runs behind a wait overlay. The parent screen must be
' assigned before closing, because closing moves focus to that parent.
Option Explicit On
Option Infer On

Imports System.Data.Entity
Imports System.Drawing.Printing
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports Microsoft.Win32
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Classes.Classe_Financeiro_Cobranca_Manutencao_Filtro
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Modulos
Imports S9_Utilitarios_Dados

Public Class Tela_Busca_Cobranca_Pendencias
    
#Region "Propriedades"
    ''' <summary>
    ''' Must be assigned by the caller before the screen is closed, since B_Voltar_Pendencias_Click
    ''' focuses this parent's B_Confirmar after the hide animation.
    ''' </summary>
    Public Property Tela_Pai As BuscaCobrancaAgrupada

    Private _Espera_Circular_Pesquisa As Espera_Circular

#End Region

#Region "Variáveis"

    ''' <summary>
    ''' Holds the controller that owns the filter and the result set; the read-only property below
    ''' is what the XAML binds to through DataContext.
    ''' </summary>
    Private WithEvents _Controlador As Classe_Cobranca_Manutencao

    Public ReadOnly Property Controlador As Classe_Cobranca_Manutencao
        Get
            Return _Controlador
        End Get
    End Property
#End Region

#Region "Construtor" 'Construtor
    ''' <summary>
    ''' The default filter is configured first and the search-kind flag is set afterwards. Each Case
    ''' pairs two enum values that get the same flag and column layout. Any other value sets no
    ''' flag, hides no column and keeps the header from the XAML.
    ''' </summary>
    Public Sub New(ByVal Tipo_Busca As Enum_Tipo_Busca_Cobranca)
        InitializeComponent()

        _COntrolador = New Classe_Cobranca_Manutencao()
        Controlador.Configurar_Filtro_Padrao(Tipo_Busca)
        Select Case Tipo_Busca
            ' Pending searches have no protest or receipt data, so the protest name, protest date,
            ' receipt date, received value and days-received columns and the protest grid are
            ' hidden.
            Case Enum_Tipo_Busca_Cobranca.Cobrancas_Sem_Resultado, Enum_Tipo_Busca_Cobranca.Pendencia_Pago
                Controlador.Filtro.Tipo_Busca_Pendencia = True
                Coluna_Nome_protesto.Visibility = Windows.Visibility.Collapsed
                Coluna_Data_Protestado.Visibility = Windows.Visibility.Collapsed
                Grid_Protestado.Visibility = Windows.Visibility.Collapsed
                Coluna_Data_Recebimento.Visibility = Windows.Visibility.Collapsed
                Coluna_Valor_Recebido.Visibility = Windows.Visibility.Collapsed
                Coluna_Dias_Recebido.Visibility = Windows.Visibility.Collapsed
            ' Incluir_Protesto is treated exactly like Protestos_Nao_Recebidos_No_Prazo: the
            ' updated value and receipt columns are hidden and the header is replaced.
            Case Enum_Tipo_Busca_Cobranca.Protestos_Nao_Recebidos_No_Prazo, Enum_Tipo_Busca_Cobranca.Incluir_Protesto
                Controlador.Filtro.Tipo_Busca_Protesto_Nao_Recebido = True
                Coluna_Atualizado.Visibility = Windows.Visibility.Collapsed
                Coluna_Data_Recebimento.Visibility = Windows.Visibility.Collapsed
                Coluna_Valor_Recebido.Visibility = Windows.Visibility.Collapsed
                Coluna_Dias_Recebido.Visibility = Windows.Visibility.Collapsed

                Cab_Nome.Text = "Cobrança - Protestos não Recebidos"
            ' Titles to withdraw from protest hide the due date, delay days, step, value and
            ' updated-value fields.
            Case Enum_Tipo_Busca_Cobranca.Titulos_A_Retirar_Protesto, Enum_Tipo_Busca_Cobranca.Retirar_Protesto
                Controlador.Filtro.Tipo_Busca_Titulos_Retirar_Protesto = True
                Coluna_Atualizado.Visibility = Windows.Visibility.Collapsed
                Coluna_Vencimento.Visibility = Windows.Visibility.Collapsed
                Coluna_Dias_Atraso.Visibility = Windows.Visibility.Collapsed
                Coluna_Passo.Visibility = Windows.Visibility.Collapsed
                Campo_Valor.Visibility = Windows.Visibility.Collapsed
                Campo_Atualizado.Visibility = Windows.Visibility.Collapsed

                Cab_Nome.Text = "Cobrança - Títulos a Retirar do Protesto"
        End Select

        ' Assigned only after the filter flags are set, so the bindings are first evaluated
        ' against the already configured filter.
        Me.DataContext = Controlador
    End Sub
#End Region

#Region "Impressao Lista de Resultados"

    ''' <summary>
    ''' Serves both the print and export buttons, and the sender decides which action runs. The wait
    ''' overlay is shown first. Its callback reads the branch logo on a worker thread, then queues
    ''' the grid work on the UI thread through Dispatcher.BeginInvoke. The Task.Run completes once
    ''' that work is queued, so the overlay hides with the clicked button refocused.
    ''' </summary>
    Private Sub B_Imprimir_Lista_Click(ByVal sender As Object, ByVal e As Windows.RoutedEventArgs) Handles B_Exportar_Planilha.Click, B_Imprimir_Lista.Click
        Try
            Dim Espera As New Espera_Circular()

            Exibir_Tela(Espera, Tela_Raiz_Pendencias, Tela_Em_Si_Pendencias, False, 300, 0, True,
                        Async Sub()
                            Await Task.Run(
                                Sub()
                                    Dim Logotipo As String = ""
                                    Logotipo = Ambiente.Filial_Atual.Instancia.Logotipo_Pequena
                                    Dispatcher.BeginInvoke(New UiCallback(
                                                           Sub()
                                                               ' Equals identifies the clicked button by comparing
                                                               ' it with B_Imprimir_Lista; any other sender, here
                                                               ' B_Exportar_Planilha, takes the export branch.
                                                               If CType(sender, JaltaRioButton).Equals(B_Imprimir_Lista) Then
                                                                   Try
                                                                       DataGrid_Resultados.Imprimir(Cab_Nome.Text, "", GrapeCity.ActiveReports.Document.Section.PageOrientation.Portrait, "", Nothing, Nothing)

                                                                   Catch ex As Exception
                                                                       ' A print failure is shown in a dialog rather than
                                                                       ' propagated, and that dialog is linked to the print
                                                                       ' button.
                                                                       Dialogo.Exibir(Tela_Raiz_Pendencias, Tela_Em_Si_Pendencias, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Imprimir_Lista, Nothing, "", TextAlignment.Center, False, True, False)

                                                                   End Try
                                                               Else
                                                                   Dim Local As String = ""

                                                                   Dim Salvar_Arquivo As New SaveFileDialog
                                                                   Salvar_Arquivo.InitialDirectory = Ambiente.Sistema.StartUpPath
                                                                   ' The suggested name comes from the header text,
                                                                   ' e.g. "Cobrança - Protestos não Recebidos.xls"
                                                                   ' inside the startup folder.
                                                                   Salvar_Arquivo.FileName = Ambiente.Sistema.StartUpPath & "\" & Cab_Nome.Text & ".xls"
                                                                   Salvar_Arquivo.Filter = "XLS (*.xls) | *.xls"
                                                                   Dim resultado As Nullable(Of Boolean) = Salvar_Arquivo.ShowDialog

                                                                   ' ShowDialog returns True on OK and False on cancel.
                                                                   ' A True or missing result still counts only if a
                                                                   ' file name exists. For example, cancelling gives
                                                                   ' False and skips the export, while OK with a name
                                                                   ' gives True and exports.
                                                                   If Not resultado.HasValue OrElse resultado Then
                                                                       If String.IsNullOrEmpty(Salvar_Arquivo.FileName) Then
                                                                           resultado = False
                                                                       End If
                                                                   Else
                                                                       resultado = False
                                                                   End If
                                                                   If resultado Then
                                                                       Local = Salvar_Arquivo.FileName
                                                                       Try
                                                                           DataGrid_Resultados.Exportar(JaltaRioDataGrid.Formato_Exportacao.XLS, Local)

                                                                       Catch ex As Exception
                                                                           Dialogo.Exibir(Tela_Raiz_Pendencias, Tela_Em_Si_Pendencias, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Exportar_Planilha, Nothing, "", TextAlignment.Center, False, True, False)
                                                                       End Try

                                                                   End If
                                                               End If
                                                           End Sub))
                                End Sub)

                            ' Runs after the awaited worker task: the overlay is hidden over 300
                            ' ms, then focus returns to the button that was clicked.
                            Ocultar_Tela(Espera, 300, 0, True,
                                         Sub()
                                             CType(sender, Controls.Button).Focus()
                                         End Sub, False, Nothing)
                        End Sub, Nothing, True, Nothing)
        Catch ex As Exception
            ' An exception raised while starting the overlay ends the handler without showing any
            ' message.
            Return

        End Try

    End Sub
#End Region

#Region "DataGrid"
    ''' <summary>
    ''' After a sort, the template column's cell template is swapped so the sorted field is
    ''' displayed first. For example, sorting by Nome_Cliente shows the name before the code.
    ''' Non-template columns and any other sort path keep their current template.
    ''' </summary>
    Private Sub DataGrid_Ordenou(ByVal sender As Object, ByVal e As Alterou_OrdenacaoEventArgs) Handles DataGrid_Resultados.Alterou_Ordenacao
        If TypeOf e.Coluna IsNot JaltaRioDataGridColuna_Template Then
            Return
        End If
        Dim Coluna As JaltaRioDataGridColuna_Template

        Coluna = CType(e.Coluna, JaltaRioDataGridColuna_Template)

        Select Case e.SortMemberPath
            Case "Codigo_Cliente"
                Coluna.CellTemplate = CType(FindResource("Template_Codigo_Nome"), DataTemplate)
            Case "Nome_Cliente"
                Coluna.CellTemplate = CType(FindResource("Template_Nome_Codigo"), DataTemplate)
            Case "Codigo_Protesto"
                Coluna.CellTemplate = CType(FindResource("Template_Codigo_Protesto"), DataTemplate)
            Case "Nome_Protesto"
                Coluna.CellTemplate = CType(FindResource("Template_Protesto_Codigo"), DataTemplate)
        End Select
    End Sub

    ''' <summary>
    ''' Public so the row template can route its origin button here. Tela_Origem is compared against
    ''' Ler_Codigo of each origin, and the matching link screen opens modally over this screen with
    ''' the row's Ordem_Conta. A code that matches no Case does nothing.
    ''' </summary>
    Public Sub Origem_Click(ByVal Sender As Object, ByVal e As Botao_Clicado_EventArgs)

        Dim Tela_N As Integer = 0

        Dim Ordem_Conta As Integer = 0

        Dim Passo As View_Financeiro_Cobranca_Passos = DirectCast(e.Item, View_Financeiro_Cobranca_Passos)

        Tela_N = Passo.Tela_Origem

        Ordem_Conta = CInt(Passo.Ordem_Conta)

        Select Case Tela_N
            ' All six of these account and order origins open the same financial-account link
            ' screen.
            Case Ler_Codigo(Tela_De_Origem.Contas_A_Receber), Ler_Codigo(Tela_De_Origem.Contas_A_Pagar), Ler_Codigo(Tela_De_Origem.Novo_Pedido), Ler_Codigo(Tela_De_Origem.Atualizar_Pedido), Ler_Codigo(Tela_De_Origem.Serie_Contas_A_Pagar), Ler_Codigo(Tela_De_Origem.Serie_Contas_A_Receber)

                Dim Tela_Visualizacao As New Tela_Link_Financeiro_Contas(Ordem_Conta, True, False, False, False)

                Exibir_Tela(Tela_Visualizacao, Tela_Raiz_Pendencias, Tela_Em_Si_Pendencias, True, 300, 0, True, Nothing, Nothing, True, Nothing)
            Case Ler_Codigo(Tela_De_Origem.Caixa)

                Dim Tela_Visualizacao As New Tela_Link_Caixa(Ordem_Conta, False)

                Exibir_Tela(Tela_Visualizacao, Tela_Raiz_Pendencias, Tela_Em_Si_Pendencias, True, 300, 0, True, Nothing, Nothing, True, Nothing)

            Case Ler_Codigo(Tela_De_Origem.Extrato_Conta)
                Dim Tela_Visualizacao As New Tela_Link_Movimento(Ordem_Conta, True, True)

                Exibir_Tela(Tela_Visualizacao, Tela_Raiz_Pendencias, Tela_Em_Si_Pendencias, True, 300, 0, True, Nothing, Nothing, True, Nothing)
            Case Ler_Codigo(Tela_De_Origem.Pre_Pedido), Ler_Codigo(Tela_De_Origem.Adiantamento)
                Dim Tela_Visualizacao As New Tela_Link_Credito_Cliente(Ordem_Conta, True, True)

                Exibir_Tela(Tela_Visualizacao, Tela_Raiz_Pendencias, Tela_Em_Si_Pendencias, True, 300, 0, True, Nothing, Nothing, True, Nothing)

            Case Ler_Codigo(Tela_De_Origem.Transferencia_Entre_Filiais), Ler_Codigo(Tela_De_Origem.Contas_A_Receber_De_Contrato)

                Dim Tela_Visualizacao As New Tela_Link_Conta_Caderno(Ordem_Conta, True)

                Exibir_Tela(Tela_Visualizacao, Tela_Raiz_Pendencias, Tela_Em_Si_Pendencias, True, 300, 0, True, Nothing, Nothing, True, Nothing)


        End Select

    End Sub

    ''' <summary>
    ''' Opens the customer information screen for the row's Ordem_Cli_For with a 200 ms animation.
    ''' The clicked control is passed along to the information screen.
    ''' </summary>
    Private Sub Cliente_Click(ByVal sender As Object, ByVal e As Botao_Clicado_EventArgs)

        Dim Passo As View_Financeiro_Cobranca_Passos = DirectCast(e.Item, View_Financeiro_Cobranca_Passos)


        Dim Informacoes As New Tela_Informacoes(CInt(Passo.Ordem_Cli_For), Sender, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao)

        Exibir_Tela(Informacoes, Tela_Raiz_Pendencias, Tela_Em_Si_Pendencias, True, 200, 0, True, Nothing, Nothing, True, Nothing)

    End Sub
#End Region

#Region "BuscaRapida"

    ''' <summary>
    ''' SelectedIndex is -1 when the selection is cleared, and in that case the step combo is not
    ''' reloaded.
    ''' </summary>
    Private Sub Combo_Tipo_Cobranca_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Combo_Tipo_Cobranca.SelectionChanged
        If Combo_Tipo_Cobranca.SelectedIndex = -1 Then
            Return
        End If
        Carregar_Passos_Combo()
    End Sub

    ''' <summary>
    ''' The selected collection type is passed as an integer, and the controller fills Combo_Passos
    ''' from it. Because this is an Async Sub, callers continue without waiting for the load.
    ''' </summary>
    Private Async Sub Carregar_Passos_Combo()

        Await Controlador.Carregar_Combo_Passos(CInt(Combo_Tipo_Cobranca.SelectedValue), Combo_Passos)

    End Sub

    Private Async Sub Pesquisar()
        ' The step combo is handed to the controller's search through the ComboBox_Opcao_Combo_OK
        ' named argument.
        Await Controlador.Pesquisar(ComboBox_Opcao_Combo_OK:=Combo_Passos)

    End Sub

#End Region

#Region "Eventos"

    ''' <summary>
    ''' F11 searches, F5 clears and Escape closes, each only while its button is enabled. These
    ''' three keys are marked handled even when their button is disabled, while every other key
    ''' keeps bubbling.
    ''' </summary>
    Private Sub Tela_Busca_Cobranca_Pendencias_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        e.Handled = True
        Select Case e.Key
            Case Key.F11
                If B_Buscar_Pendencias.IsEnabled Then
                    B_Buscar_Pendencias_Click()
                End If
            Case Key.F5
                If B_Limpar_Pendencias.IsEnabled Then
                    B_Limpar_Pendencias_Click()
                End If
            Case Key.Escape
                If B_Voltar_Pendencias.IsEnabled Then
                    B_Voltar_Pendencias_Click()
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub

#End Region

#Region "Leave"

    Private Sub Tela_Busca_Cobranca_Pendencias_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' A Static local keeps its value between Loaded events, so focus is moved only on the
        ' first load even if the screen is loaded again.
        Static Foco As Boolean = False
        'Coloca o foco no combobox para que o 'Busca Rapida' seja funcional
        If Not Foco Then
            Foco = True
            ' Moving to the next focusable element puts the focus on the combobox, as the comment
            ' above notes.
            MoveFocus(New System.Windows.Input.TraversalRequest(FocusNavigationDirection.Next))

        End If

    End Sub

#End Region
    Private Sub B_Buscar_Pendencias_Click() Handles B_Buscar_Pendencias.Click
        Pesquisar()
    End Sub

    Private Sub B_Limpar_Pendencias_Click() Handles B_Limpar_Pendencias.Click
        Controlador.Limpar_Filtro()
    End Sub

    Private Sub B_Voltar_Pendencias_Click() Handles B_Voltar_Pendencias.Click
        ' Hides this screen over 300 ms, then hands focus back to the parent's confirm button.
        Ocultar_Tela(Me, 300, 0, True,
        Sub()
            Tela_Pai.B_Confirmar.Focus()
        End Sub, False, Nothing)
    End Sub

    Private Sub Filial_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Filial_Busca.Clicou_Lupa

        ' Opens the branch lookup seeded with the typed text. Only branches whose Codigo and Ordem
        ' are both greater than zero are listed, sorted by "Nome".
        Controlador.Filtro.Detalhe_Filial.Selecionar(Tela_Raiz_Pendencias, Tela_Em_Si_Pendencias, "Filiais - Busca", Combo_Tipo_Cobranca, Nothing, Filial_Busca.Text, Function(w) w.Codigo > 0 AndAlso w.Ordem > 0, Nothing, Nothing, "Nome", Nothing, Nothing, Nothing, Filial_Busca, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub B_Gravar_Filtros_Click() Handles B_Gravar_Filtros.Click

        Try
            ' Persists the current filter values. Any failure is shown in an error dialog with a
            ' fixed explanatory prefix and is not rethrown.
            Controlador.Filtro.Gravar_Lista()
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz_Pendencias, Tela_Em_Si_Pendencias, "Erro", "Houve o erro abaixo ao gravar os filtros da tela de busca." & vbCrLf & vbCrLf & ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Buscar_Pendencias, Nothing, "", TextAlignment.Center, False, True, False)

        End Try
    End Sub

    Private Sub B_Limpar_Filtros_Click() Handles B_Limpar_Filtros.Click
        ' Calls the filter's own Limpar_Propriedades, which is a different call from the
        ' controller's Limpar_Filtro used by B_Limpar_Pendencias.
        Controlador.Filtro.Limpar_Propriedades()
    End Sub
End Class
