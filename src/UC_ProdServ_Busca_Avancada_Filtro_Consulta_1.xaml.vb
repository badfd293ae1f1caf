' Code-behind for a WPF user control that holds the advanced product and service search filter
' fields. It finds its host search screen lazily through the visual tree and makes that screen's
' controller its DataContext. Save, clear and manufacturer lookup are then forwarded to the
' controller's filter sub-controller. On Tab, several key handlers push pending text into their
' bindings and move focus to the host's search element. A help popup is kept in a field so that at
' most one is open at a time.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Markup

Imports S9_Ambiente.Ambiente
Imports JaltaRio_Classe_Dados.JaltaRioClasse_Dados
Imports S9_Classe_Dados
Imports S9_Classes

Imports S9_Utilitarios_Dados
Imports JaltaRio_Funcoes.Arvore_Visual
Imports JaltaRio_Funcoes.Ex_Enumeradores
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes

Partial Public Class UC_ProdServ_Busca_Avancada_Filtro_Consulta_1
    Inherits UserControl

    ''' <summary>
    ''' Cached host screen, Nothing until the getter finds it or the setter assigns it.
    ''' </summary>
    Private _Tela_Pai As Tela_Busca_ProdServ_Avancada

    Public Property Tela_Pai() As Tela_Busca_ProdServ_Avancada
        Get
            ' The ancestor search runs on first access rather than in the constructor. If no
            ' ancestor is found, Nothing is returned and the search repeats on the next access.
            ' Handlers below dereference the result directly.
            If Me._Tela_Pai Is Nothing Then
                Me._Tela_Pai = Localiza_Visual_Parent(Of Tela_Busca_ProdServ_Avancada)(Me, Nothing)
                ' The DataContext is set only when a host is found, so this control's bindings
                ' resolve against the host's controller.
                If Me._Tela_Pai IsNot Nothing Then Me.DataContext = Me._Tela_Pai.Controlador
            End If
            Return Me._Tela_Pai
        End Get
        Set(value As Tela_Busca_ProdServ_Avancada)
            ' Assigning the host here skips the DataContext step that the lazy lookup performs.
            Me._Tela_Pai = value
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub B_Gravar_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar.Click
        Try
            ' Any exception from saving is shown in a modal error dialog with its message
            ' appended, so it does not propagate out of the click.
            Tela_Pai.Controlador.Controlador_Filtro_Busca_Avancada.Gravar_Lista()
        Catch ex As Exception
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Erro", "Houve o erro abaixo ao tentar gravar." & vbCrLf & vbCrLf & ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Padrao, Nothing, B_Gravar, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

    Private Sub B_Limpar_Click(sender As Object, e As RoutedEventArgs) Handles B_Limpar.Click
        Tela_Pai.Controlador.Controlador_Filtro_Busca_Avancada.Limpar_Propriedades()
    End Sub

    Private Sub Codigo_Fabricante_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Codigo_Fabricante.Clicou_Lupa
        ' The Me.Tela_Pai getter runs first and fills _Tela_Pai, which the remaining arguments
        ' read directly. The currently typed code is passed in, and the predicate keeps only items
        ' with Codigo greater than 0.
        Me.Tela_Pai.Controlador.Controlador_Filtro_Busca_Avancada.Detalhe_Fabricante.Selecionar(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Fabricantes - Busca", _Tela_Pai.Buscar, Nothing, Codigo_Fabricante.Text, Nothing _
                                                                                                                                                       , Function(C) C.Codigo > 0 _
                                                                                                                                                     , Nothing,
                                                                                                     "", Nothing, Nothing, New Thickness(), Nothing, False, False, Ler_Item(Of Estilo_Borda_Fundo_Modulos, String)(Tela_Pai.Nome_Estilo_Borda_Externa, True), Nothing, 0, True, True, True, "")
    End Sub

    Private Sub M_Observacao_KeyDown(sender As Object, e As KeyEventArgs) Handles M_Observacao.KeyDown
        If e.Key = Key.Tab Then
            ' Writes the typed text to the bound source before focus moves to the search element.
            Observacao.GetBindingExpression(TextBox.TextProperty).UpdateSource()
            Tela_Pai.Buscar.Focus()
        End If
    End Sub

    Private Sub M_Texto_Adicional_KeyDown(sender As Object, e As KeyEventArgs) Handles M_Texto_Adicional.KeyDown
        If e.Key = Key.Tab Then
            Texto_Adicional.GetBindingExpression(TextBox.TextProperty).UpdateSource()
            Tela_Pai.Buscar.Focus()
        End If
    End Sub

    Private Sub Menu_Fabricante_Filtro_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Fabricante.SubmenuClosed
        ' When the manufacturer menu closes, the code box's current text is committed to its
        ' source.
        Codigo_Fabricante.GetBindingExpression(TextBox.TextProperty).UpdateSource()
    End Sub

    Private Sub Industria_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Industria.PreviewKeyDown
        If e.Key = Key.Tab Then
            Tela_Pai.Buscar.Focus()
            ' Marking the key handled stops the default Tab navigation, so focus stays on the
            ' search element.
            e.Handled = True
        End If
    End Sub

    Private Sub Codigo_Fabricante_KeyDown(sender As Object, e As KeyEventArgs) Handles Codigo_Fabricante.KeyDown
        If e.Key = Key.Tab Then
            Tela_Pai.Buscar.Focus()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Last help popup shown, reused to decide whether a new one may open.
    ''' </summary>
    Dim eex As Ajuda_Tipo_de_Filtro


    Private Sub B_Ajuda_Filtro_Click(sender As Object, e As RoutedEventArgs) Handles B_Ajuda_Filtro.Click
        ' A new popup opens only when none exists or the previous one is closed; clicks while it
        ' is open do nothing.
        If eex Is Nothing OrElse eex.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechada Then
            eex = New Ajuda_Tipo_de_Filtro
            eex.Mostrar(Me, B_Ajuda_Filtro, Nothing)
        End If
    End Sub
End Class
