' Code-behind for a WPF user control that finds its enclosing Tela_Informacoes and works through
' that screen's Controlador. It opens the branch lookup, and it clears movements when the search
' is rebuilt. The rebuild button and F10 share one path into Remontar_Pesquisa. Sorting events
' swap cell templates on four template columns, and changing the end date clears a stale
' start-date error.
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls

Public Class UC_Informacoes_Vendas_Entradas

#Region "Tela"
    Public ReadOnly Property Tela_Pai As Tela_Informacoes
        Get
            ' A Static local in an instance property keeps its value per instance, so the parent
            ' is searched for only until a lookup returns a non-Nothing result.
            Static _tela_pai As Tela_Informacoes = Nothing
            If _tela_pai Is Nothing Then
                _tela_pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Informacoes)(Me, Nothing)
            End If
            Return _tela_pai
        End Get
    End Property

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Columns are matched by exact header text. For example, sorting "Vendedor 1" by
    ''' Codigo_Vendedor selects Template_Vendedor_Destaque_Codigo, and any other sort path on that
    ''' column selects the Nome template. Other columns keep their templates.
    ''' </summary>
    Private Sub DataGrid_Completo_Alterou_Ordenacao(coluna As Object, e As Alterou_OrdenacaoEventArgs) Handles DataGrid_Completo.Alterou_Ordenacao
        If TypeOf e.Coluna Is JaltaRioDataGridColuna_Template Then
            ' The TypeOf test above guarantees this conversion succeeds.
            Dim col As JaltaRioDataGridColuna_Template = e.Coluna
            If e.Coluna.Header = "Vendedor 1" Then
                If e.SortMemberPath = "Codigo_Vendedor" Then
                    col.CellTemplate = Me.FindResource("Template_Vendedor_Destaque_Codigo")
                Else
                    col.CellTemplate = Me.FindResource("Template_Vendedor_Destaque_Nome")
                End If
            End If
            If e.Coluna.Header = "Produto / Serviço" Then
                If e.SortMemberPath = "Codigo_Prod_Serv" Then
                    col.CellTemplate = Me.FindResource("Template_Produto_Destaque_Codigo")
                Else
                    col.CellTemplate = Me.FindResource("Template_Produto_Destaque_Nome")
                End If
            End If
            If e.Coluna.Header = "Tamanho" Then
                If e.SortMemberPath = "Codigo_Tamanho" Then
                    col.CellTemplate = Me.FindResource("Template_Tamanho_Destaque_Codigo")
                Else
                    col.CellTemplate = Me.FindResource("Template_Tamanho_Destaque_Nome")
                End If
            End If
            If e.Coluna.Header = "Cor" Then
                If e.SortMemberPath = "Codigo_Cor" Then
                    col.CellTemplate = Me.FindResource("Template_Cor_Destaque_Codigo")
                Else
                    col.CellTemplate = Me.FindResource("Template_Cor_Destaque_Nome")
                End If
            End If
        End If


    End Sub

    Private Sub Filial_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Filial_Busca.Clicou_Lupa
        ' Passes the lookup control and its current text to the controller's Selecionar, along
        ' with the screen references and the caption.
        Tela_Pai.Controlador.Detalhe_Filial_Movimento.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Filiais - Busca", Me.Filial_Busca, Nothing, Me.Filial_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub UC_Informacoes_Vendas_Entradas_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' WPF reports F10 as a system key, so it appears in SystemKey rather than Key. Setting
        ' Handled keeps the press from going any further.
        If e.SystemKey = Key.F10 Then
            e.Handled = True
            ' Focus moves to the button first, so the previously focused input loses focus before
            ' the rebuild runs.
            Me.Button_Remontar.Focus()
            Button_Remontar_Click()
        End If
    End Sub

    Private Sub Button_Remontar_Click() Handles Button_Remontar.Click
        Remontar_Pesquisa()
    End Sub

    Private Async Sub Remontar_Pesquisa()
        ' With no Await, this Async Sub runs synchronously and only clears the controller's
        ' movements.
        Tela_Pai.Controlador.Limpar_Movimentos()

    End Sub

    Private Sub Data_Final_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Data_Final.Data_Selecionada_Changed

        ' para evitar de ficar a mensagem de erro da data inicial mesmo depois que for corrigido
        If Not String.IsNullOrEmpty(Me.Data_Inicial.Mensagem_Erro) Then
            Me.Data_Inicial.Mensagem_Erro = ""
            Me.Data_Inicial.Mensagem_Atencao = ""
        End If

    End Sub

#End Region


End Class
