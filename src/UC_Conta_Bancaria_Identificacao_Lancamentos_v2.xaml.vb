' A WPF user control that lists bank account entries in a data grid and handles that grid's
' actions: opening the originating screen of a manual entry, swapping a column's cell template
' when sorting changes, exporting to an .xls file and printing. The enclosing
' BankAccountIdentificationScreen is found once up the visual tree and cached. Dialogs, opened
' screens and printing all go through that parent, so these handlers rely on the control being
' placed inside it.
#Region "Imports"

Imports System.Windows
Imports System.Windows.Controls
Imports System.ComponentModel
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Imports JaltaRioControls.JaltaRioDataGridColuna_Template

Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Funcoes.Conversao_de_Dados
Imports JaltaRio_Funcoes.Ex_Enumeradores

Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Ambiente

Imports S9_Funcoes
Imports S9_Controles

Imports System.Windows.Threading
Imports JaltaRioControls

Imports System.Windows.Controls.Label

Imports S9_Telas.BankAccountIdentificationScreen
Imports JaltaRio_Funcoes

#End Region

Partial Public Class UC_Conta_Bancaria_Identificacao_Lancamentos_v2
    Inherits System.Windows.Controls.UserControl

#Region "Atributos"


#End Region

#Region "Construtores"

    Sub New()
        InitializeComponent()
    End Sub

#End Region

#Region "Tela Pai"


    Private _Tela_Pai As BankAccountIdentificationScreen
    ReadOnly Property Tela_Pai As BankAccountIdentificationScreen
        Get
            ' The search runs only while the cached value is Nothing, so a failed lookup is
            ' retried on every later access.
            If IsNothing(_Tela_Pai) = True Then _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of BankAccountIdentificationScreen)(Me, Nothing)

            Return _Tela_Pai
        End Get
    End Property

#End Region

#Region "Métodos"

    ''' Objetivo: Recebe os eventos evocados pelo botão de origem, definido nas celulas da coluna local do Datagrid
    Private Sub Origem_Clicada(sender As Object, e As Botao_Clicado_EventArgs)
        Dim Lancamento As View_Financeiro_Contas_Bancarias_Lancamentos = e.Item

        Dim Tela As Tela_Link_Conta_Bancaria
        ' Only entries whose origin code matches the manual-account code open a screen; any other
        ' origin does nothing.
        Select Case Lancamento.Tela_Origem
            Case Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Conta_Manual)
                ' The link screen is built from the entry's Ordem value.
                Tela = New Tela_Link_Conta_Bancaria(Lancamento.Ordem)
                Exibir_Tela(Tela, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True)
        End Select

    End Sub

    Private Sub DataGrid_Lancamentos_Alterou_Ordenacao(coluna As Object, e As Alterou_OrdenacaoEventArgs) Handles DataGrid_Lancamentos.Alterou_Ordenacao


        ' Only template columns get a new cell template; other column types are left as they are.
        If TypeOf e.Coluna Is JaltaRioDataGridColuna_Template Then

            Dim Coluna_Template As JaltaRioDataGridColuna_Template = e.Coluna

            ' Sorting by Codigo_Conta uses the code-highlight template, and any other sort path
            ' uses the name-highlight template.
            If e.SortMemberPath = "Codigo_Conta" Then
                Coluna_Template.CellTemplate = FindResource("Template_Conta_Destaque_Codigo")
            Else
                Coluna_Template.CellTemplate = FindResource("Template_Conta_Destaque_Nome")
            End If

        End If


    End Sub

    Private Sub B_Exportar_Excel_Click(sender As Object, e As RoutedEventArgs) Handles B_Exportar_Excel.Click

        Dim Arquivo = ""
        Dim Exportar As New System.Windows.Forms.SaveFileDialog With {.InitialDirectory = Ambiente.Sistema.StartUpPath, _
                .FileName = Ambiente.Sistema.StartUpPath & "\" & "Lançamentos Bancários Encontrados" & ".xls", .Filter = "XLS (*.xls) | *.xls"}
        ' Cancelling the save dialog leaves before any export is attempted.
        If Exportar.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Return

        Arquivo = Exportar.FileName

        If String.IsNullOrEmpty(Exportar.FileName) Then Return

        Try
            DataGrid_Lancamentos.Exportar(JaltaRioControls.JaltaRioDataGrid.Formato_Exportacao.Excel, Arquivo)

        Catch ex As Exception
            ' Export errors are shown as a message dialog tied to the export button, not rethrown.
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, , , False, , , , B_Exportar_Excel)
        End Try


    End Sub

    Private Sub B_Imprimir_Click(sender As Object, e As RoutedEventArgs) Handles B_Imprimir.Click
        Try
            ' Printing is handed to the parent screen's controller, and any exception is shown in
            ' the same kind of dialog.
            Call Tela_Pai.Controlador.Imprimir()
        Catch ex As Exception
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, , , False, , , , B_Imprimir)
        End Try


    End Sub

#End Region

End Class
