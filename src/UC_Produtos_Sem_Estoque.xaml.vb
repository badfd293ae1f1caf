Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRioControls.JaltaRioDataGrid
Imports S9_Ambiente.Enumerador
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados.Arquivos_Ajuda
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados

Public Class UC_Produtos_Sem_Estoque

    'TACLA-936

    'O objetivo dessa tela é mostrar produtos com estoque zerado ou negativo

    Inherits UserControl

#Region "Variaveis"

    Public Property Tela_Enum As Tela_Origem_Logs = 138

    Private _Tela_Pai As UC_Telas_Movimento 'Tela Mãe
    Public ReadOnly Property Tela_Pai As UC_Telas_Movimento 'Tela Mãe
        Get
            Return _Tela_Pai
        End Get
    End Property

    ''' <summary>
    ''' Resolved on first read through the parent's parent, then cached. Configurar must have set
    ''' _Tela_Pai first, or this read throws.
    ''' </summary>
    Public ReadOnly Property Controlador() As Classe_Aviso_Produtos_Sem_Estoque
        Get
            If _Controlador Is Nothing Then
                _Controlador = Tela_Pai.Tela_Pai.Controlador.Controlador_Aviso_Produtos_Sem_Estoque
            End If

            Return _Controlador
        End Get
    End Property
    Dim WithEvents _Controlador As Classe_Aviso_Produtos_Sem_Estoque

    Private _Espera_Circular As New Espera_Circular

    Dim _Quantidade_Registros_Originais As Int64 = 0
    Private _Inicializado As Boolean = False


#End Region

#Region "Construtor"

    Public Sub New()
        '
        ' OK
        '
        ' < Sumário >
        '   Construtor da tela

        ' < /Sumário >
        '
        ' < Histórico >
        '   TACLA-936 - [08/08/2022] - Criação 
        ' < /Histórico >
        '

        InitializeComponent()

    End Sub

    Public Sub Configurar(Tela_Pai As UC_Telas_Movimento)
        '
        ' OK
        '
        ' < Sumário >
        '   Colocar essa tela como componente da outra (Aviso Primario)
        ' < /Sumário >
        '
        ' < Histórico >
        '   TACLA-936 - [08/08/2022] - Criação 
        ' < /Histórico >
        '
        _Tela_Pai = Tela_Pai
        ' This must follow the _Tela_Pai assignment, because the Controlador getter walks through
        ' it. The data grid binds to Aviso_Primario on this context.
        Me.DataContext = Controlador

    End Sub

#End Region

#Region "Metodos"

    Private Sub UC_Produtos_Sem_Estoque_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Only F1 is consumed. Every other key is released so it keeps routing to parent elements.
        e.Handled = True
        Select Case e.Key
            Case Key.F1
                Abrir_Ajuda(Tela_Enum)
            Case Else
                e.Handled = False
        End Select

    End Sub

#End Region

#Region "Eventos"

    Private Sub Tela_Grade_Avisos(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        '
        ' TACLA-957 - [13/07/2022] - Criação
        '
        Static OneTime As Boolean = False

        If OneTime Then
            Exit Sub
        End If

        OneTime = True

    End Sub

    ''' <summary>
    ''' This is an Async Sub, so callers such as UC_Telas_Movimento.Atualizar_Grid cannot await it
    ''' and return before the data arrives.
    ''' </summary>
    <DebuggerStepThrough()>
    Public Async Sub Atualizar_Grid(Configuracoes_Funcionarios As Classe_Funcionarios_Configuracoes_Avisos)
        '
        ' TESTADO - ok
        '
        ' < Sumário >
        '   Atualiza os dados do grid
        ' < /Sumário >
        '
        ' < Histórico >
        '   TACLA-936 - [08/08/2022] - Criação 
        ' < /Histórico >
        '

        Dim MinhaThread As New Thread(AddressOf Controlador.Pesquisar_Dados_Grid)
        ' The grid query runs on its own thread while Pesquisar_Aviso_Primario is awaited
        ' alongside it, so the two searches overlap.
        MinhaThread.Start()

        Await Controlador.Pesquisar_Aviso_Primario()

        'Quando o processo encerrar, será executado esse método
        Await Task.Run(Sub()
                           ' Polls every 10 ms on a pool thread so the UI thread stays free. The
                           ' count saved afterwards is read only once the grid query has finished.
                           While MinhaThread.IsAlive
                               System.Threading.Thread.Sleep(10)
                           End While
                       End Sub)

        'Agora é salvo o numero de itens originais para a palavra chave " dados nao sao atualizados com o ultimo item"
        _Quantidade_Registros_Originais = Controlador.Aviso_Primario.Grid_Lista_Produtos.Count


    End Sub

    '-------------------------------------------------------LOGS-------------------------------------------------------
    Public Sub Grava_Log(Descricao As String, Tipo As Tipo_Log, Optional Buscados As String = "")
        '
        ' < Sumário >
        '   Grava log da tela
        ' < /Sumário >
        '
        ' < Parâmetros > 
        '   Descricao: String 
        '   Tipo: Tipo_Log 
        ' < /Parâmetros >
        '
        ' < Retorno >
        '   Void
        ' < /Retorno> 
        '
        ' < Histórico >
        '   TACLA-957 - [13/07/2022] - Criação 
        ' < /Histórico >
        '
        Gravar_Log(Modulo_Log.Telas, Tela_Enum, Tipo, Nivel_Log.Alterações, Descricao, 0, 0, Buscados, S9_Ambiente.Ambiente.Filial_Atual.Instancia.Ordem, 0, False)

    End Sub


    Private Sub Listbox_Contagem_Produto_Sem_Estoque_Alterou_Ordenacao(sender As Object, e As Alterou_OrdenacaoEventArgs) Handles Listbox_Contagem_Produto_Sem_Estoque.Alterou_Ordenacao
        ' Only template columns carry a CellTemplate that can be swapped. Other column types keep
        ' their cells when the sort changes.
        If TypeOf (e.Coluna) Is JaltaRioDataGridColuna_Template Then
            Dim colunaTemp As JaltaRioDataGridColuna_Template = e.Coluna
            ' The column is matched by its header text, so renaming the Produto header stops the
            ' swap. The chosen template follows the sort key, code or name.
            If e.Coluna.Header = "Produto" Then
                If e.SortMemberPath = "Codigo_Produto" Then
                    ' FindResource throws if the key is not found in this control's resource
                    ' lookup.
                    colunaTemp.CellTemplate = Me.FindResource("Template_Produtos_Destaque_Codigo")
                Else
                    colunaTemp.CellTemplate = Me.FindResource("Template_Produtos_Destaque_Nome")
                End If
            End If
        End If
    End Sub
#End Region

End Class
