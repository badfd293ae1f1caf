' Shows forecast payable or receivable accounts in a grid and offers refresh, export to .xls,
' print and close actions. The Pagar/Receber value passed to the constructor decides whether
' Tipo_Cli_For yields the supplier or the client name, and the Loaded handler pushes that text
' into the header. The owning AccountEntryScreen is found by walking up the visual tree on first
' use and then cached. Refresh hands the work to that screen's controller, and sort changes swap
' in highlight cell templates for the code and name columns.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Ambiente.Enumerador
Imports S9_Funcoes
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Tamanhos_Dialogo_Modal
Imports JaltaRioControls
Imports JaltaRioControls.JaltaRioDataGridColuna_Template
Imports JaltaRioControls.JaltaRioDataGrid

Public Class PayableReceivableForecastControl
    Implements System.ComponentModel.INotifyPropertyChanged

    Public Event Fechou_Tela()

    Private _Tipo_RecPag As S9_Ambiente.Enumerador.Financeiro.Pagar_Receber
    Private _Tela_Pai As AccountEntryScreen

    ''' <summary>
    ''' Only a non-Nothing result is cached, so if the control is not yet inside an
    ''' AccountEntryScreen the search is simply retried on the next access.
    ''' </summary>
    Public ReadOnly Property Tela_Pai As AccountEntryScreen
        Get
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of AccountEntryScreen)(Me, Nothing)
            End If

            Return _Tela_Pai
        End Get
    End Property

    ''' <summary>
    ''' Any value other than Pagar, Receber included, falls through to the Cliente name.
    ''' </summary>
    Public ReadOnly Property Tipo_Cli_For As String
        Get
            If (_Tipo_RecPag = S9_Ambiente.Enumerador.Financeiro.Pagar_Receber.Pagar) Then
                Return JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Tipos_Cliente.Fornecedor)
            End If

            Return JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Tipos_Cliente.Cliente)
        End Get
    End Property

    Public Sub New(Tipo_RecPag As S9_Ambiente.Enumerador.Financeiro.Pagar_Receber)

        ' Assigned before InitializeComponent so the field is already set while the XAML loads.
        _Tipo_RecPag = Tipo_RecPag

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Fechou_Tela is not raised here directly but from the lambda handed to the hide animation.
    ''' </summary>
    Private Sub B_Fechar_Click(sender As Object, e As RoutedEventArgs) Handles B_Fechar.Click

        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True,
         Sub() RaiseEvent Fechou_Tela(), False, Nothing)

    End Sub

    ''' <summary>
    ''' Only template columns are handled; the four listed sort paths each get their highlight
    ''' template, and any other path leaves the column unchanged. FindResource throws if a template
    ''' key is missing, and this handler never restores the previous template.
    ''' </summary>
    Private Sub DataGrid_Grade_Alterou_Ordenacao(coluna As Object, e As Alterou_OrdenacaoEventArgs) Handles DataGrid_Grade.Alterou_Ordenacao

        If (Not TypeOf e.Coluna Is JaltaRioControls.JaltaRioDataGridColuna_Template) Then
            Return
        End If

        Dim Coluna_Template_atual = DirectCast(e.Coluna, JaltaRioDataGridColuna_Template)

        Select Case (e.SortMemberPath)
            Case "Codigo_Cliente"
                Coluna_Template_atual.CellTemplate = DirectCast(Me.FindResource("Template_Destaque_Codigo"), DataTemplate)
            Case "Codigo_Filial"
                Coluna_Template_atual.CellTemplate = DirectCast(Me.FindResource("Template_Filial_Destaque_Codigo"), DataTemplate)
            Case "Nome_Cliente"
                Coluna_Template_atual.CellTemplate = DirectCast(Me.FindResource("Template_Destaque_Nome"), DataTemplate)
            Case "Nome_Filial"
                Coluna_Template_atual.CellTemplate = DirectCast(Me.FindResource("Template_Filial_Destaque_Nome"), DataTemplate)
        End Select

    End Sub

    Private Sub UC_Contas_Pagar_Receber_Previstas_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Tipo_Cli_For never raises PropertyChanged, so the header's Text binding is re-read by
        ' hand once the control is loaded.
        Tipo_Header.GetBindingExpression(TextBlock.TextProperty).UpdateTarget()

    End Sub

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Private Sub B_Atualizar_Grid_Click(sender As Object, e As RoutedEventArgs) Handles B_Atualizar_Grid.Click

        ' Without an ancestor screen there is no controller to refill the grid, so the click does
        ' nothing.
        If (Tela_Pai Is Nothing) Then
            Return
        End If

        Tela_Pai.Controlador.Preencher_Contas_Previstas()

    End Sub

    Private Sub B_Exportar_Click(sender As Object, e As RoutedEventArgs) Handles B_Exportar.Click

        Try

            Dim Grid_Enderecos_Export As String = ""

            Dim Janela_Salvar = New System.Windows.Forms.SaveFileDialog
            Janela_Salvar.InitialDirectory = S9_Ambiente.Ambiente.Sistema.StartUpPath
            ' Slashes in the culture's short date are replaced by dashes so the date can be part
            ' of a file name.
            Janela_Salvar.FileName = S9_Ambiente.Ambiente.Sistema.StartUpPath & "\Contas Previstas - " & DateTime.Now.ToShortDateString().Replace("/", "-") & ".xls"
            Janela_Salvar.Filter = "XLS (*.xls) | *.xls"

            With Janela_Salvar
                If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    ' A cancelled dialog or an empty name skips the export without any message.
                    If (Not String.IsNullOrEmpty(Janela_Salvar.FileName)) Then

                        Grid_Enderecos_Export = Janela_Salvar.FileName

                        DataGrid_Grade.Exportar(JaltaRioDataGrid.Formato_Exportacao.Excel, Grid_Enderecos_Export)

                    End If
                End If
            End With


        Catch ex As Exception
            ' Any exception from the dialog or from the export is shown as a message instead of
            ' propagating.
            Dialogo.Exibir(Tela_Pai.Tela_Raiz,
                Tela_Em_Si,
                "Atenção",
                ex.Message,
                Nothing,
                Nothing,
                False,
                "", Tamanhos_Dialogo_Modal.Media, Nothing, Nothing, Nothing,
                "", TextAlignment.Center, False, True, False)
        End Try

    End Sub

    Private Sub B_Imprimir_Click(sender As Object, e As RoutedEventArgs) Handles B_Imprimir.Click

        ' The report title carries the current short date and the page is printed in portrait.
        DataGrid_Grade.Imprimir("Contas Previstas - " & DateTime.Now.ToShortDateString, "", GrapeCity.ActiveReports.Document.Section.PageOrientation.Portrait, _
                                "", Nothing, Nothing)


    End Sub

End Class
