Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports S9_Classes
Imports S9_DirtyChecker

''' <summary>
''' The customer/supplier credit entry screen (markup C_Contas_Receber_Lancamento_Cobranca.xaml): the branch,
''' customer, date, action (the customer leaves credit or the company gives it back), value, description and who
''' brought it; Gravar writes the entry with its account (Classe_Financeiro_Credito_Lancamento), Imprimir prints its
''' receipt and tells the screen that opened it (Apos_Imprimir), Buscar lists the customer's entries. The credit
''' screens of the sale, order and service order derive from it, hiding the search and fixing the customer.
''' </summary>
Partial Public Class DockedScreen

    Public Event Apos_Imprimir()

    Public ReadOnly Property Controlador As New Classe_Financeiro_Credito_Lancamento

    ''' <summary>Shown from another screen instead of the menu: after a save the receipt is printed at once.</summary>
    Protected _Exibir_Fora_Menu As Boolean
    Protected WithEvents _DChecker As DirtyChecker

    Public Sub New(Optional Exibir_Busca As Boolean = True)
        InitializeComponent()
        Controlador.Nova_Linha()
        DataContext = Controlador
        Acao_Combo.SelectedIndex = CInt(Controlador.Acao_Valor_Movimentado)
        If Not Exibir_Busca Then
            DataGrid_Resultados.Visibility = Visibility.Collapsed
            Ajuda_Resultados.Visibility = Visibility.Collapsed
        End If
        _DChecker = New DirtyChecker With {.Container = Tela_Em_Si}
    End Sub

    Private Sub DockedScreen_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Acao_Combo.SelectedIndex = CInt(Controlador.Acao_Valor_Movimentado)
        _DChecker.Start()
    End Sub

    Private Sub Acao_Combo_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Acao_Combo.SelectionChanged
        If Acao_Combo.SelectedIndex >= 0 Then Controlador.Acao_Valor_Movimentado = CType(Acao_Combo.SelectedIndex, Credito_Fornecedor_Acao_Valor_Movimentado)
    End Sub

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar.IsEnabled = e.Dirty OrElse Controlador.Linha_Nova
    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        e.Ocorreu_Erro = True
        Try
            Controlador.Gravar_Linha()
            e.Ocorreu_Erro = False
            _DChecker.Start()
            If _Exibir_Fora_Menu Then Imprimir()
        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Adic_Ret_Valor, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

    Private Sub B_Novo_Click(sender As Object, e As RoutedEventArgs) Handles B_Novo.Click
        Controlador.Nova_Linha()
        Acao_Combo.SelectedIndex = CInt(Controlador.Acao_Valor_Movimentado)
        _DChecker.Start()
        Cliente_Fornecedor_Codigo.Focus()
    End Sub

    ''' <summary>Opens the search of the entries (CreditEntrySearchScreen, over the controller's search filter); the entries found are listed.</summary>
    Private Sub B_Buscar_Click(sender As Object, e As RoutedEventArgs) Handles B_Buscar.Click
        DataGrid_Resultados.Visibility = Visibility.Visible
        Ajuda_Resultados.Visibility = Visibility.Visible
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(New CreditEntrySearchScreen, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    Private Sub B_Imprimir_Click(sender As Object, e As RoutedEventArgs) Handles B_Imprimir.Click
        Imprimir()
    End Sub

    ''' <summary>Prints the receipt of the entry written (customer, date, action, value, description) and raises Apos_Imprimir.</summary>
    Public Sub Imprimir()
        If Controlador.Linha IsNot Nothing AndAlso Controlador.Linha.Ordem <> 0 Then
            Dim Impressao As New PrintDialog
            If Impressao.ShowDialog() = True Then
                Dim Documento As New FlowDocument With {.PagePadding = New Thickness(50)}
                Documento.Blocks.Add(New Paragraph(New Run("Lançamento de Crédito nº " & Controlador.Linha.Ordem)) With {.FontSize = 18})
                Documento.Blocks.Add(New Paragraph(New Run(
                    "Cliente/Fornecedor: " & CStr(Controlador.Detalhe_Cli_For.Valor_Detalhe) & vbCrLf &
                    "Data: " & If(Controlador.Linha.Data.HasValue, Controlador.Linha.Data.Value.ToShortDateString(), "") & vbCrLf &
                    "Ação: " & CStr(CType(Acao_Combo.SelectedItem, ComboBoxItem)?.Content) & vbCrLf &
                    "Valor: " & Controlador.Linha.Valor.ToString("C") & vbCrLf &
                    "Descrição: " & Controlador.Linha.Descricao & vbCrLf &
                    "Responsável: " & Controlador.Linha.Responsavel)))
                Impressao.PrintDocument(CType(Documento, IDocumentPaginatorSource).DocumentPaginator, "Lançamento de Crédito")
            End If
        End If
        RaiseEvent Apos_Imprimir()
    End Sub

End Class
