' Shows the collection history of one account, using as DataContext the controller that the steps
' list has already loaded. The constructor stores a control to refocus and may replace the outer
' border's style with one looked up by key in a shared resource dictionary. Back or Escape hides
' the control through an animation and returns focus to the stored control. Sorting a template
' column swaps its cell template.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Ink
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports S9_Funcoes
Imports S9_Classe_Dados
Imports S9_Classes
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports JaltaRioControls

Public Class UC_Informacoes_Historico_Cobranca_Historico

    Private _Retorno_Foco As System.Windows.Controls.Control

    ''' <summary>
    ''' Loads the dictionary from the relative component URI on every call and returns the entry
    ''' stored under item. A key that is not present returns Nothing.
    ''' </summary>
    Private Function Dicionario_Recursos(url As String, item As String) As Object
        Dim Dict As ResourceDictionary
        Dim Item_Encontrado As Object
        Dim My_Uri As System.Uri = New System.Uri(url, UriKind.Relative)
        Dict = DirectCast(Application.LoadComponent(My_Uri), ResourceDictionary)
        Item_Encontrado = New Object
        Item_Encontrado = Dict(item)
        Return Item_Encontrado
    End Function

    Public Sub New(Retorno_Foco As Windows.Controls.Control,
                   Borda_Fundo_Modulo As S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos,
                   Controlador_Cobranca As Classe_Cobranca_Manutencao)

        ' Esta chamada é exigida pelo designer.
        Me.InitializeComponent()
        ' Kept for the callback in B_Voltar_Click.
        _Retorno_Foco = Retorno_Foco
        ' Adicione quaisquer inicializações após a chamada de InitializeComponent().
        If Not Borda_Fundo_Modulo = Nothing Then
            Dim Estilo_Borda = Dicionario_Recursos("/S9_Recursos;component/Bordas_Shapes.xaml",
                                                   JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Borda_Fundo_Modulo))

            If Estilo_Borda IsNot Nothing Then
                Me.Borda_Externa.Style = Estilo_Borda
            End If

        End If
        Me.DataContext = Controlador_Cobranca

    End Sub

    Private Sub UC_Informacoes_Historico_Cobranca_Historico_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The Static flag makes only the first Loaded move focus to B_Voltar, so later Loaded
        ' events leave focus where it is.
        Static Carregado As Boolean = False
        If Carregado Then Return
        Carregado = True
        Me.B_Voltar.Focus()
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' Focus goes back to _Retorno_Foco only through the callback passed to Ocultar_Tela.
        Modulo_Animacoes.Ocultar_Tela(Me,
                                      300,
                                      0,
                                      True,
                                      Sub()
                                          _Retorno_Foco.Focus()
                                      End Sub,
                                      False,
                                      Nothing)
    End Sub

    Private Sub UC_Informacoes_Historico_Cobranca_Historico_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Only Escape is marked handled, and it acts exactly like Back.
        e.Handled = True
        Select Case e.Key
            Case Key.Escape
                B_Voltar_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub DataGrid_Cobranca_Historico_Alterou_Ordenacao(coluna As Object, e As Alterou_OrdenacaoEventArgs) Handles DataGrid_Cobranca_Historico.Alterou_Ordenacao
        If TypeOf e.Coluna Is JaltaRioDataGridColuna_Template Then
            Dim Coluna_Template = DirectCast(e.Coluna, JaltaRioDataGridColuna_Template)
            ' Any sort path other than Codigo_Funcionario selects Template_Apelido_Codigo, unlike
            ' the steps list, which leaves unknown paths unchanged.
            If e.SortMemberPath = "Codigo_Funcionario" Then
                Coluna_Template.CellTemplate = Me.FindResource("Template_Codigo_Apelido")
            Else
                Coluna_Template.CellTemplate = Me.FindResource("Template_Apelido_Codigo")
            End If
        End If
    End Sub

End Class
