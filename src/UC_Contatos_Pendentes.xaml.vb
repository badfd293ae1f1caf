' User control whose bindings come from a controller fetched lazily from the parent screen's own
' parent, so Configurar must run before anything reads Controlador. Configurar stores the parent
' and then sets the DataContext, and that assignment is what triggers the fetch. F1 opens help for
' the screen given by Tela_Enum, the same value that tags every entry Grava_Log writes. When the
' contacts grid is re-sorted on its Cliente column, the cell template is swapped so the highlight
' follows the sort field.
Imports System.Windows.Threading
Imports System.Windows.Input
Imports S9_Ambiente
Imports System.ComponentModel
Imports S9_Classes
Imports S9_Sync_Classes
Imports S9_Funcoes

Public Class UC_Contatos_Pendentes
    Public Property Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.Avisos_Cadastros_Contatos_Pendentes
    Private WithEvents _Controlador As Classe_Aviso_Contatos_Pendentes
    Private _Tela_Pai As UC_Telas_Outros
    Private _Espera_Circular As New Espera_Circular
    Public Shadows ReadOnly Property Controlador As Classe_Aviso_Contatos_Pendentes
        Get
            ' Resolves the controller once, through the parent's parent, and caches it. Reading
            ' this before Configurar has set _Tela_Pai raises a NullReferenceException, and a
            ' later change of parent is not picked up.
            If Me._Controlador Is Nothing Then Me._Controlador = Me._Tela_Pai.Tela_Pai.Controlador.Controlador_Aviso_Contatos_Pendentes
            Return Me._Controlador
        End Get
    End Property
    Private _Quantidade_Registros_Originais As Long = 0
    Private _Inicializado As Boolean = False


    Public Sub Configurar(ByVal Tela_Pai As UC_Telas_Outros)

        Me._Tela_Pai = Tela_Pai
        ' Reading Controlador here performs the lazy fetch, which is why _Tela_Pai has to be
        ' assigned on the line before.
        Me.DataContext = Controlador

    End Sub

    Private Sub UC_Contatos_Pendentes_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' The key is marked handled up front and released in Case Else, so only F1 is swallowed
        ' and every other key keeps routing.
        e.Handled = True
        Select Case e.Key
            Case Key.F1
                S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)


            Case Else
                e.Handled = False

        End Select
    End Sub
    Private Sub Tela_Grade_Avisos(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' Loaded can fire again each time the control re-enters the visual tree. This Static flag
        ' lets the handler's body run only on the first time.
        Static _Foi_Carregado_pelo_Loaded As Boolean = False
        If _Foi_Carregado_pelo_Loaded = True Then Exit Sub
        _Foi_Carregado_pelo_Loaded = True

    End Sub
    Public Async Sub Atualizar_Grid(ByVal Configuracoes_Funcionarios As Classe_Funcionarios_Configuracoes_Avisos)

    End Sub
    Public Sub Grava_Log(ByVal Descricao As String, ByVal Tipo As S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log, _
                         Optional ByVal Buscados As String = "")

        ' The two skipped optional arguments take their defaults. The entry is tagged with the
        ' Desktop module, Normal level and the current branch's Ordem.
        S9_Utilitarios_Dados.Funcoes_Util_Dados.Gravar_Log(S9_Utilitarios_Dados.Funcoes_Util_Dados.Modulo_Log.Desktop, Tela_Enum, Tipo, S9_Utilitarios_Dados.Funcoes_Util_Dados.Nivel_Log.Normal, Descricao, , , Buscados, Ambiente.Filial_Atual.Instancia.Ordem)

    End Sub

    Private Sub Data_Grid_Contatos_Alterou_Ordenacao(ByVal sender As Object, ByVal e As JaltaRioControls.Alterou_OrdenacaoEventArgs) Handles Data_Grid_Contatos.Alterou_Ordenacao
        Dim _coluna As JaltaRioControls.JaltaRioDataGridColuna_Template = e.Coluna
        ' A sort change that reports no column leaves all templates untouched.
        If e.Coluna Is Nothing Then Exit Sub

        If e.Coluna.Header = "Cliente" Then
            ' Sorting Cliente by "Codigo" selects Template_Cliente_Destaque_Codigo, and any other
            ' member path selects the name template. FindResource throws if the key is not in
            ' scope.
            If e.SortMemberPath = "Codigo" Then
                _coluna.CellTemplate = FindResource("Template_Cliente_Destaque_Codigo")
            Else
                _coluna.CellTemplate = FindResource("Template_Cliente_Destaque_Nome")
            End If
        End If
    End Sub
End Class
