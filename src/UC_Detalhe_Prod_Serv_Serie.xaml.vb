' A WPF user control for recording the series of one movement item, for either an entry or an exit
' screen. Series reach the item in three ways: typed into TextBox_Serie (located on lost focus,
' then saved on Enter or the create button), picked in a search of the product's series in the
' current branch, or read from a text file with one per line. Every path goes through
' Movimento_Item.Controlador_Movimento_Item_Serie, whose current Linha is filled and saved by
' Gravar_Linha, after which the grid is refreshed. Selecting requires the recorded count to equal
' the item quantity, then hides the control and raises Concluido. Going back hides it without
' raising anything.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Ambiente.Ambiente
Imports S9_Funcoes
Imports S9_Funcoes.Dialogo
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports JaltaRioControls

Partial Public Class UC_Detalhe_Prod_Serv_Serie
    Implements INotifyPropertyChanged

#Region "Eventos"

    ''' <summary>
    ''' Raised by Envia_Propriedade_Alterada so that bindings against this control, which is its own
    ''' DataContext, pick up new values.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Event Cancelou()
    ''' <summary>
    ''' Raised only from Button_Selecionar_Click, after the count checks pass, inside the callback
    ''' that runs once the control is hidden.
    ''' </summary>
    Public Event Concluido()

#End Region

#Region "Atributos"

    ''' <summary>
    ''' WithEvents so the Fechou_Janela and Selecionou_Entidade handlers follow whichever search
    ''' screen is currently assigned; a new one is created on each magnifier click.
    ''' </summary>
    Private WithEvents _Tela_Pesquisa As Tela_Busca_Basicos(Of View_Prod_Serv_Series, View_Prod_Serv_Series)

    ''' <summary>
    ''' Blocks a second magnifier click from opening another search while one is open; cleared when
    ''' the search closes or returns a selection.
    ''' </summary>
    Private _Pesquisando As Boolean = False
    Private _Somente_Leitura As Boolean
    ''' <summary>
    ''' Fixed by the constructor; its negation, Tela_Entrada, is what Localiza receives.
    ''' </summary>
    Private _Tela_Saida As Boolean

    Private _Movimento_Item As Movimento_Item

    ''' <summary>
    ''' Focused after the control is hidden by Voltar or Selecionar; when Nothing, focus is left
    ''' alone.
    ''' </summary>
    Private _Retorno_Foco As Control

#End Region

#Region "Propriedades"

    ''' <summary>
    ''' Read by the Loaded handler to choose which control gets initial focus.
    ''' </summary>
    Public Property Somente_Leitura As Boolean
        Get
            Somente_Leitura = _Somente_Leitura
        End Get
        Set(ByVal value As Boolean)
            _Somente_Leitura = value
            Envia_Propriedade_Alterada("Somente_Leitura")
        End Set
    End Property

    Public Property Movimento_Item As Movimento_Item
        Get
            Movimento_Item = _Movimento_Item
        End Get
        Set(ByVal value As Movimento_Item)
            _Movimento_Item = value
            Envia_Propriedade_Alterada("Movimento_Item")
        End Set
    End Property

    Public ReadOnly Property Tela_Saida As Boolean
        Get
            Return _Tela_Saida
        End Get
    End Property

    Public ReadOnly Property Tela_Entrada As Boolean
        Get
            ' True exactly when the control was built for an entry screen, i.e. Tela_Saida is
            ' False.
            Return _Tela_Saida = False
        End Get
    End Property


#End Region

#Region "Construtores"

    ''' <summary>
    ''' Both the side button stack and the control itself use Me as DataContext, so XAML bindings
    ''' resolve against this control's properties. The magnifier handler is attached here with
    ''' AddHandler rather than through a Handles clause.
    ''' </summary>
    Public Sub New(ByVal Movimento_Item As Movimento_Item, ByVal Tela_Saida As Boolean, Optional ByVal Retorno_Foco As Control = Nothing, Optional ByVal Verificar_Configuracao As Boolean = True)

        InitializeComponent()
        _Retorno_Foco = Retorno_Foco
        _Movimento_Item = Movimento_Item
        Stack_Botoes_Laterais.DataContext = Me
        Me.DataContext = Me
        _Tela_Saida = Tela_Saida

        AddHandler TextBox_Serie.Clicou_Lupa, AddressOf TextBox_Serie_Clicou_Lupa

    End Sub

#End Region

    Public Sub Envia_Propriedade_Alterada(ByVal Propriedade As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Propriedade))
    End Sub

    Private Sub Button_Voltar_Click() Handles Button_Voltar.Click

        ' Ocultar_Tela runs the given callback after hiding; here it only restores focus and
        ' raises no event.
        Modulo_Animacoes.Ocultar_Tela(Me, , , , Sub() If _Retorno_Foco IsNot Nothing Then _Retorno_Foco.Focus())

    End Sub

    ''' <summary>
    ''' The magnifier of the series field searches the series of the item's product in the current
    ''' branch, from the typed text; the one chosen is added to the item (_Tela_Pesquisa_Selecionou_Entidade).
    ''' </summary>
    Private Sub TextBox_Serie_Clicou_Lupa(sender As Object, e As RoutedEventArgs)
        If _Pesquisando Then Exit Sub
        _Pesquisando = True
        ' A null product order becomes 0, so the filter then matches only series whose
        ' Ordem_Prod_Serv is 0.
        Dim Ordem_Prod_Serv As Integer = CInt(If(Movimento_Item.Linha_Banco_Dados.Ordem_Prod_Serv, 0))
        Dim Ordem_Filial As Integer = Filial_Atual.Instancia.Ordem
        ' The typed text is the initial search text, and the filter keeps only series of this
        ' item's product in the current branch. Results come back through the two _Tela_Pesquisa
        ' handlers below.
        _Tela_Pesquisa = New Tela_Busca_Basicos(Of View_Prod_Serv_Series, View_Prod_Serv_Series)(
            Me.Tela_Raiz, Me.Tela_Em_Si, "Séries - Busca", TextBox_Serie, Nothing, TextBox_Serie.Text, Nothing,
            Function(S) S.Ordem_Prod_Serv = Ordem_Prod_Serv And S.Ordem_Filial = Ordem_Filial,
            {"Serie"}, "Serie", {"Serie"})
    End Sub

    Private Sub _Tela_Pesquisa_Fechou_Janela() Handles _Tela_Pesquisa.Fechou_Janela

        _Pesquisando = False

    End Sub

    Private Sub _Tela_Pesquisa_Selecionou_Entidade(ByVal Entidades_Selecionada As System.Collections.Generic.List(Of S9_Classe_Dados.View_Prod_Serv_Series)) Handles _Tela_Pesquisa.Selecionou_Entidade

        ' Reset before the early exits so a new search is possible whatever the outcome.
        _Pesquisando = False
        If Entidades_Selecionada Is Nothing Then Exit Sub
        If Entidades_Selecionada.Count = 0 Then Exit Sub
        ' Only the first entity is used, even if the search returned several.
        Dim View_Serie = Entidades_Selecionada.FirstOrDefault
        If View_Serie Is Nothing Then Exit Sub

        ' Nova_Linha must come first, because Linha then refers to the new line that these fields
        ' fill and Gravar_Linha saves.
        Movimento_Item.Controlador_Movimento_Item_Serie.Nova_Linha()
        Movimento_Item.Controlador_Movimento_Item_Serie.Linha.Ordem_Prod_Serv_Serie = View_Serie.Ordem
        Movimento_Item.Controlador_Movimento_Item_Serie.Linha.Serie = View_Serie.Serie

        Try
            Movimento_Item.Controlador_Movimento_Item_Serie.Gravar_Linha()
            Grid_Series.Items.Refresh()
            Grid_Series.ScrollIntoView(Grid_Series.Items.Item(Grid_Series.Items.Count - 1))
            TextBox_Serie.Focus()
        Catch ex As Campo_Obrigatorio_Branco
            ' Only a blank "Serie" field is flagged on the text box; blank-field errors naming any
            ' other field are caught and not shown.
            Select Case ex.Nome_Campo
                Case "Serie"
                    TextBox_Serie.Mensagem_Erro = ex.Message
                    Dialogo_Modal.Mostrar("Atenção", ex.Message, TextBox_Serie)
            End Select
        Catch ex As Campo_Incorreto
            ' Here the field name compared is "Série" with an accent; other names are caught and
            ' not shown.
            Select Case ex.Nome_Campo
                Case "Série"
                    TextBox_Serie.Mensagem_Erro = ex.Message
                    Dialogo_Modal.Mostrar("Atenção", ex.Message, TextBox_Serie)
            End Select
        Catch ex As Exception
            ' Any other failure is shown with focus returning to the create button.
            Dialogo_Modal.Mostrar("Atenção", ex.Message, Button_Criar_Serie)
        End Try

    End Sub

    Private Sub TextBox_Serie_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles TextBox_Serie.KeyDown

        ' While the box is in search mode, Enter is left to the box itself.
        If TextBox_Serie.Busca Then
            Exit Sub
        End If

        If e.Key = Key.Enter Then
            ' Blank text is ignored. Moving focus to the button first makes TextBox_Serie lose
            ' focus, which runs Localiza with the typed text before the create handler saves the
            ' line. Marking the key handled keeps it from reaching the control's own KeyDown
            ' handler.
            If TextBox_Serie.Text.Trim.Length > 0 Then
                e.Handled = True
                Button_Criar_Serie.Focus()
                Button_Criar_Serie_Click()
            End If
        End If

    End Sub

    Private Sub Button_Criar_Serie_Click() Handles Button_Criar_Serie.Click

        Try
            ' Atualização de Fonte força a validação do Model.
            Me.TextBox_Serie.GetBindingExpression(TextBox.TextProperty).UpdateSource()
            ' Saves the controller's current line, which Localiza loaded from the typed text when
            ' the box lost focus.
            Movimento_Item.Controlador_Movimento_Item_Serie.Gravar_Linha()
            Grid_Series.Items.Refresh()
            Grid_Series.ScrollIntoView(Grid_Series.Items.Item(Grid_Series.Items.Count - 1))
            TextBox_Serie.Focus()
        Catch ex As Campo_Obrigatorio_Branco
            Select Case ex.Nome_Campo
                Case "Serie"
                    TextBox_Serie.Mensagem_Erro = ex.Message
                    Dialogo_Modal.Mostrar("Atenção", ex.Message, TextBox_Serie)
            End Select
        Catch ex As Campo_Incorreto
            Select Case ex.Nome_Campo
                Case "Série"
                    TextBox_Serie.Mensagem_Erro = ex.Message
                    Dialogo_Modal.Mostrar("Atenção", ex.Message, TextBox_Serie)
            End Select
        Catch ex As Exception
            Dialogo_Modal.Mostrar("Atenção", ex.Message, Button_Criar_Serie)
        End Try

    End Sub

    Private Sub Tela_Detalhe_Tipo_Prod_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' A read-only screen focuses Voltar, since there is nothing to type.
        If Somente_Leitura Then
            Button_Voltar.Focus()
        Else
            TextBox_Serie.Focus()
        End If

    End Sub

    Private Sub Button_Selecionar_Click() Handles Button_Selecionar.Click

        ' The count must equal Quantidade exactly. With Quantidade 3, four recorded series hit
        ' this check and two hit the next one; only three pass to the hide step.
        If Movimento_Item.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Serie.Count > Movimento_Item.Quantidade Then
            Dialogo_Modal.Mostrar("Atenção", "Você lançou mais séries do que deveria. Favor corrigir.", Button_Selecionar)
            Exit Sub
        End If

        If Movimento_Item.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Serie.Count < Movimento_Item.Quantidade Then
            Dialogo_Modal.Mostrar("Atenção", "Você lançou menos séries do que deveria. Favor corrigir.", Button_Selecionar)
            Exit Sub
        End If

        Modulo_Animacoes.Ocultar_Tela(Me, , , , Sub()
                                                     RaiseEvent Concluido()
                                                     If _Retorno_Foco IsNot Nothing Then _Retorno_Foco.Focus()
                                                 End Sub)

    End Sub

    Private Sub Tela_Detalhe_Tipo_Prod_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front; Case Else clears it so that keys other than F2 and Escape reach
        ' other handlers. Each shortcut fires only if its button is enabled and visible.
        e.Handled = True

        Select Case e.Key
            Case Key.F2
                If Button_Selecionar.IsEnabled = True AndAlso Button_Selecionar.IsVisible Then
                    Button_Selecionar.Focus()
                    Button_Selecionar_Click()
                End If
            Case Key.Escape
                If Button_Voltar.IsEnabled = True AndAlso Button_Voltar.IsVisible Then
                    Button_Voltar.Focus()
                    Button_Voltar_Click()
                End If
            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub Button_Apagar_Tudo_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Button_Apagar_Tudo.Click

        ' An empty grid has nothing to delete, so no confirmation is asked.
        If Grid_Series.Items.Count = 0 Then
            Exit Sub
        End If

        ' "Não" is the default answer, and only the exact reply "Sim" clears every series; any
        ' other reply returns focus to the button.
        If Dialogo_Modal.Mostrar("Atenção", "Deseja realmente remover todas as séries?", Button_Apagar, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, , "Não") = "Sim" Then
            Movimento_Item.Controlador_Movimento_Item_Serie.Apagar_Lista()
            Grid_Series.Items.Refresh()
            TextBox_Serie.Focus()
        Else
            Button_Apagar_Tudo.Focus()
        End If

    End Sub

    Private Sub Button_Apagar_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Button_Apagar.Click

        ' SelectedIndex below 0 means no row is selected.
        If Grid_Series.SelectedIndex < 0 Then
            Dialogo_Modal.Mostrar("Atenção", "Selecione ao menos uma série para remover.", Button_Apagar)
            Button_Apagar.Focus()
            Exit Sub
        End If

        If Dialogo_Modal.Mostrar("Atenção", "Deseja realmente remover a(s) série(s) selecionada(s)?", Button_Apagar, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, , "Não") = "Sim" Then
            ' Copies the selected rows into a separate list first, so the loop does not enumerate
            ' SelectedItems while Apagar_Serie changes the rows behind the grid.
            Dim Series_Selecionadas = New List(Of S9_Classe_Dados.View_Movimento_Prod_Serv_Serie)(From F In (Grid_Series.SelectedItems) Select DirectCast(F, S9_Classe_Dados.View_Movimento_Prod_Serv_Serie))
            For Each VS As S9_Classe_Dados.View_Movimento_Prod_Serv_Serie In Series_Selecionadas
                Movimento_Item.Controlador_Movimento_Item_Serie.Apagar_Serie(VS)
            Next
            Grid_Series.Items.Refresh()
            TextBox_Serie.Focus()
        End If

    End Sub

    Private Sub Button_Inserir_Serie_Arquivo_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Button_Inserir_Serie_Arquivo.Click

        ' A Windows Forms dialog limited to a single .txt file, opening in the application's
        ' startup folder.
        Dim Caixa_Di As New System.Windows.Forms.OpenFileDialog()
        Caixa_Di.Multiselect = False
        Caixa_Di.Filter = "Documento de Texto (.txt)|*.txt"
        Caixa_Di.InitialDirectory = Ambiente.Sistema.StartUpPath

        Dim Arquivo_Open As System.Windows.Forms.OpenFileDialog = Caixa_Di
        If Arquivo_Open.ShowDialog = Forms.DialogResult.Cancel Then
            Exit Sub
        End If
        If Arquivo_Open.FileName = String.Empty Then
            Exit Sub
        End If

        ' Each file line is one series. Failures do not stop the loop; they are gathered into one
        ' message.
        Dim _Item_Em_Processamento As String = ""
        Dim _Mensagem_Erro As String = ""

        Using Leitor As New System.IO.StreamReader(Arquivo_Open.FileName)
            Do While Leitor.EndOfStream = False
                _Item_Em_Processamento = Leitor.ReadLine()
                If _Item_Em_Processamento Is Nothing Then Continue Do
                If _Item_Em_Processamento.Trim.Length = 0 Then Continue Do
                ' Blank lines and lines longer than 20 characters after trimming are skipped
                ' without being reported.
                If _Item_Em_Processamento.Trim.Length > 20 Then Continue Do

                Try
                    ' The untrimmed line is located, stamped with the current user and saved. A
                    ' failure adds "line - message" to the text, with lines separated by CRLF, so
                    ' two bad lines give a two-line report.
                    Movimento_Item.Controlador_Movimento_Item_Serie.Localiza(_Item_Em_Processamento, Tela_Entrada)
                    Movimento_Item.Controlador_Movimento_Item_Serie.Linha.Ordem_Funcionario_Alteracao = Usuario_Atual.Instancia.Ordem
                    Movimento_Item.Controlador_Movimento_Item_Serie.Gravar_Linha()
                Catch ex As Exception
                    _Mensagem_Erro &= If(_Mensagem_Erro.Trim.Length > 0, vbCrLf, "") & _Item_Em_Processamento & " - " & ex.Message
                End Try
            Loop
        End Using
        ' Refreshed once after the whole file, not after each line.
        Grid_Series.Items.Refresh()

        ' The search box is cleared and refocused only when some line failed.
        If _Mensagem_Erro.Trim.Length > 0 Then
            Dialogo_Modal.Mostrar("Atenção", _Mensagem_Erro, Button_Inserir_Serie_Arquivo)
            TextBox_Serie.Text = ""
            TextBox_Serie.Focus()
        End If

    End Sub

    Private Sub TextBox_Serie_LostFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TextBox_Serie.LostFocus

        ' Loads the controller's current line from the typed text; Button_Criar_Serie_Click then
        ' saves that line.
        Movimento_Item.Controlador_Movimento_Item_Serie.Localiza(TextBox_Serie.Text, Tela_Entrada)

    End Sub

    Private Sub B_Exportar_Excel_Click(sender As Object, e As RoutedEventArgs) Handles B_Exportar_Excel.Click
        Dim Caminho_Arquivo As String = ""
        Dim Caixa_Salvar As New System.Windows.Forms.SaveFileDialog
        Caixa_Salvar.InitialDirectory = Ambiente.Sistema.StartUpPath
        ' Proposes "Séries.xls" in the startup folder as the file name.
        Caixa_Salvar.FileName = Ambiente.Sistema.StartUpPath & "\" & "Séries.xls"
        Caixa_Salvar.Filter = "XLS (*.xls) | *.xls"
        With Caixa_Salvar
            If .ShowDialog = Forms.DialogResult.OK Then
                If Not String.IsNullOrEmpty(Caixa_Salvar.FileName) Then
                    Caminho_Arquivo = Caixa_Salvar.FileName
                    Try
                        ' Export errors are shown through Exibir, with focus going back to the
                        ' export button.
                        Grid_Series.Exportar(JaltaRioDataGrid.Formato_Exportacao.XLS, Caminho_Arquivo)
                    Catch ex As Exception
                        Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , , , , , B_Exportar_Excel)
                    End Try
                End If
            End If
        End With
    End Sub

    Private Sub B_Imprimir_Click(sender As Object, e As RoutedEventArgs) Handles Button_Imprimir.Click
        Try
            ' Prints the grid under the title "Séries", with the remaining arguments left at their
            ' defaults.
            Grid_Series.Imprimir("Séries",,, , , )
        Catch ex As Exception
            Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , , , , , Button_Imprimir)
        End Try
    End Sub

End Class
