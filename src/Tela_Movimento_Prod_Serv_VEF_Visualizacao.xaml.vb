' A WPF screen that searches and lists future-delivery sales, handing the search itself to a
' controller object that also serves as the screen's DataContext. The search button, or F11, calls
' the controller's Pesquisar; the controller then raises Busca_Concluida, and the screen tells the
' user when the resulting Lista is empty. Required-field validation errors are routed to the date
' picker named in the exception, which shows the error and receives focus. When the grid's sort
' changes, columns that show both a code and a name swap cell templates to highlight the part
' being sorted.
Imports S9_Ambiente
Imports S9_Funcoes
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Xceed.Wpf.DataGrid
Imports JaltaRioControls

Public Class Tela_Movimento_Prod_Serv_VEF_Visualizacao
    Inherits JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Passed to Abrir_Ajuda on F1, so the help opened is the one registered for this screen's
    ''' value.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs
        Get
            Return Enumerador.Tela_Origem_Logs.T151
        End Get
    End Property

    Private WithEvents _Controlador As Classe_Movimento_Prod_Serv_Visualizacao_VEF

    ''' <summary>
    ''' The setter also resets DataContext so XAML bindings follow the new controller, and because
    ''' the field is WithEvents the Busca_Concluida handler moves to the new instance as well.
    ''' </summary>
    Public Property Controlador As Classe_Movimento_Prod_Serv_Visualizacao_VEF
        Get
            Return _Controlador
        End Get
        Set(value As Classe_Movimento_Prod_Serv_Visualizacao_VEF)
            _Controlador = value
            Me.DataContext = _Controlador
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        ' Esta chamada é requerida pelo designer.
        InitializeComponent()

        ' Adicione quaisquer inicializações após a chamada InitializeComponent().
        _Controlador = New Classe_Movimento_Prod_Serv_Visualizacao_VEF
        ' Binding here lets the screen work without anyone assigning Controlador from outside.
        Me.DataContext = _Controlador

    End Sub

#Region "Botões da Tela"
    ''' <summary>
    ''' Foco defaults to the initial date picker, so any error without a recognised field name still
    ''' puts focus there.
    ''' </summary>
    Private Sub B_Busca_Click() Handles B_Busca.Click

        Dim _Exception As Exception
        Dim Foco As Control = DatePicker_Data_Inicial
        Dim mensagem As String = ""
        Try
            _Controlador.Pesquisar()

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            _Exception = ex
            mensagem = _Exception.Message

            ' Only the three listed field names get an inline error, and "Data" is treated as the
            ' initial date; any other name shows just the dialog.
            Select Case ex.Nome_Campo
                Case "Data Inicial"
                    Foco = DatePicker_Data_Inicial
                    DatePicker_Data_Inicial.Mensagem_Erro = mensagem
                Case "Data Final"
                    Foco = DatePicker_Data_Final
                    DatePicker_Data_Final.Mensagem_Erro = mensagem
                Case "Data"
                    Foco = DatePicker_Data_Inicial
                    DatePicker_Data_Inicial.Mensagem_Erro = mensagem
            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", mensagem, , , , , Tamanhos_Dialogo_Modal.Médio, , Foco)

        Catch ex As Exception
            _Exception = ex
            mensagem = _Exception.Message
            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", mensagem, , , , , Tamanhos_Dialogo_Modal.Médio, , Foco)

        End Try

    End Sub
#End Region

#Region "Eventos da Tela"
    Private Sub Tela_Movimento_Prod_Serv_VEF_Visualizacao_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyDown
        ' Marked handled first and released in Case Else, so only F1, F11 and Escape are consumed
        ' and every other key keeps routing.
        e.Handled = True
        Select Case e.Key

            Case Key.F1
                S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

            Case Key.F11
                ' Checking IsEnabled makes the shortcut obey the same state as the button, so F11
                ' cannot search while the button is disabled.
                If B_Busca.IsEnabled Then
                    B_Busca_Click()
                End If

            Case Key.Escape
                ' Escape closes the screen only while the control buttons are enabled.
                If Botoes_Controle_Tela.IsEnabled Then
                    Botoes_Controle_Tela.Fechar()
                End If

            Case Else
                e.Handled = False

        End Select
    End Sub

    ''' <summary>
    ''' Guard for the Loaded handler, since WPF can raise Loaded again when the element re-enters
    ''' the visual tree; initial focus is set only the first time.
    ''' </summary>
    Private _Conclusao_Inicial As Boolean = False
    Private Sub Tela_Movimento_Prod_Serv_VEF_Visualizacao_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        If _Conclusao_Inicial = True Then
            Exit Sub
        Else
            _Conclusao_Inicial = True
        End If

#Region "Setar Foco"

        DatePicker_Data_Inicial.Focus()

#End Region

    End Sub

    ''' <summary>
    ''' Runs after the controller finishes a search; a non-empty list needs no action because the
    ''' grid is bound to it.
    ''' </summary>
    Private Sub Controlador_Busca_Concluida() Handles _Controlador.Busca_Concluida
        Dim _Exception As Exception
        Dim Foco As Control = DatePicker_Data_Inicial
        Dim mensagem As String = ""
        Try

            'Verificar lista
            If _Controlador.Lista.Count = 0 Then
                Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", vbNewLine & "Nenhuma Venda para Entrega Futura foi encontrada.", , , , , Tamanhos_Dialogo_Modal.Médio,
                               , Me.DatePicker_Data_Inicial)
            End If

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            _Exception = ex
            mensagem = _Exception.Message

            ' Unlike the button handler, this branch writes the error onto the picker without
            ' opening a dialog.
            Select Case ex.Nome_Campo
                Case "Data Inicial"
                    Foco = DatePicker_Data_Inicial
                    DatePicker_Data_Inicial.Mensagem_Erro = mensagem
                Case "Data Final"
                    Foco = DatePicker_Data_Final
                    DatePicker_Data_Final.Mensagem_Erro = mensagem
                Case "Data"
                    Foco = DatePicker_Data_Inicial
                    DatePicker_Data_Inicial.Mensagem_Erro = mensagem
            End Select

        Catch ex As Exception
            _Exception = ex
            mensagem = _Exception.Message

            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", mensagem, , , , , Tamanhos_Dialogo_Modal.Médio, , Foco)

        End Try

    End Sub

    ''' <summary>
    ''' Columns that combine a code and a name use the sort path to pick a template: sorting
    ''' "Cliente" by Codigo_Cli_For selects Template_Cliente_Destaque_Codigo, while any other path,
    ''' such as the name, selects Template_Cliente_Destaque_Nome.
    ''' </summary>
    Private Sub DataGrid_Resultados_Alterou_Ordenacao(sender As Object, e As Alterou_OrdenacaoEventArgs) Handles DataGrid_Resultados.Alterou_Ordenacao

        'Tratamento de colunas relacionadas
        Dim col As Object = e.Coluna

        ' Only template columns carry a swappable CellTemplate; any other column type is left
        ' unchanged.
        If TypeOf col Is JaltaRioDataGridColuna_Template Then

            Dim coluna As JaltaRioDataGridColuna_Template = DirectCast(col, JaltaRioDataGridColuna_Template)

            Select Case coluna.Header

                Case "Cliente"

                    If e.SortMemberPath = "Codigo_Cli_For" Then
                        ' FindResource throws if the key cannot be resolved from this screen's
                        ' resources, so each template key must exist there.
                        coluna.CellTemplate = FindResource("Template_Cliente_Destaque_Codigo")
                    Else
                        coluna.CellTemplate = FindResource("Template_Cliente_Destaque_Nome")
                    End If

                Case "Filial"

                    If e.SortMemberPath = "Codigo_Filial" Then
                        coluna.CellTemplate = FindResource("Template_Filial_Destaque_Codigo")
                    Else
                        coluna.CellTemplate = FindResource("Template_Filial_Destaque_Nome")
                    End If

                Case "Tamanho"

                    If e.SortMemberPath = "Codigo_Tamanho" Then
                        coluna.CellTemplate = FindResource("Template_Tamanho_Destaque_Codigo")
                    Else
                        coluna.CellTemplate = FindResource("Template_Tamanho_Destaque_Nome")
                    End If

                Case "Cor"

                    If e.SortMemberPath = "Codigo_Cor" Then
                        coluna.CellTemplate = FindResource("Template_Cor_Destaque_Codigo")
                    Else
                        coluna.CellTemplate = FindResource("Template_Cor_Destaque_Nome")
                    End If

                Case "Edição"

                    If e.SortMemberPath = "Codigo_Edicao" Then
                        coluna.CellTemplate = FindResource("Template_Edicao_Destaque_Codigo")
                    Else
                        coluna.CellTemplate = FindResource("Template_Edicao_Destaque_Nome")
                    End If

            End Select

            ' The product column follows the same code-or-name rule as the cases above, with
            ' Codigo_Prod_Serv as its code path.
            If e.Coluna.Header = "Produto / Serviço" Then

                If e.SortMemberPath = "Codigo_Prod_Serv" Then
                    coluna.CellTemplate = FindResource("Template_Produto_Destaque_Codigo")
                Else
                    coluna.CellTemplate = FindResource("Template_Produto_Destaque_Nome")
                End If

            End If

        End If

    End Sub

#End Region

End Class
