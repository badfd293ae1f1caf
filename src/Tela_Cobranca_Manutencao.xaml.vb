' Manages the collection screen's client account grid and assigning the current user as the person
' responsible for selected accounts. Selecting accounts keeps a multi-selection to accounts of a
' single client, then asks the controller for a summary of that selection. Assigning writes the
' current user to every selected account and then re-runs the collection search. The
' _Alterando_Selecao flag makes any nested selection call return at once while the grid selection
' is being edited.
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports System.Drawing.Printing.PrintDocument
Imports GrapeCity.ActiveReports.Document.Section
Imports TXTextControl
Imports System.Windows.Forms.DialogResult
Imports TXTextControl.SaveFormat
Imports DocumentFormat.OpenXml.Drawing.Charts
Imports DocumentFormat.OpenXml.Drawing
Imports S9_Telas.Tela_Relacionamento_Acionar_Cliente
Partial Public Class Tela_Cobranca_Manutencao

    Private Async Sub Selecionar_Contas()
        If _Alterando_Selecao Then Exit Sub
        _Alterando_Selecao = True
        Try
        If DataGrid_Cobranca_Cliente.SelectedItems.Count > 0 Then
            ' The selection is copied into a list first, because the loop below removes items from
            ' SelectedItems and must not enumerate the collection it is changing.
            Dim Contas As New List(Of View_Financeiro_Cobranca_Passos)(DataGrid_Cobranca_Cliente.SelectedItems.Cast(Of View_Financeiro_Cobranca_Passos)())
            If DataGrid_Cobranca_Cliente.SelectedItems.Count > 1 Then
                ' The first selected account sets the client, so with accounts from clients 7, 7
                ' and 9 selected in that order, the account of client 9 is deselected.
                Dim Primeira As View_Financeiro_Cobranca_Passos = Contas.First()
                Dim Ordem_Cliente = Primeira.Ordem_Cli_For
                Dim Removeu As Boolean = False
                For Each Conta As View_Financeiro_Cobranca_Passos In Contas
                    If Conta.Ordem_Cli_For <> Ordem_Cliente Then
                        DataGrid_Cobranca_Cliente.SelectedItems.Remove(Conta)
                        Removeu = True
                    End If
                Next
                If Removeu Then
                    Dim Mensagem As String = "Selecione apenas contas de um mesmo cliente."
                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Selecionar Contas", Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Nothing, "", System.Windows.TextAlignment.Center, False, True, False)
                    DataGrid_Cobranca_Cliente.Items.Refresh()
                    ' The list is rebuilt from the grid after removals so the summary gets only
                    ' the accounts still selected.
                    Contas = New List(Of View_Financeiro_Cobranca_Passos)(DataGrid_Cobranca_Cliente.SelectedItems.Cast(Of View_Financeiro_Cobranca_Passos)())
                End If
            End If
            Await Controlador.Gera_Resumo_Contas_Selecionadas(Contas)
        End If
        DataGrid_Cobranca_Cliente.UpdateLayout()
        Finally
            ' Resetting in Finally keeps later selections working even if the summary call throws.
            _Alterando_Selecao = False
        End Try
    End Sub

    Private Async Sub Pegar_Cobranca()
        Dim Mensagem As String = ""
        Dim Contas As IEnumerable(Of View_Financeiro_Cobranca_Passos) = Nothing
        If DataGrid_Cobranca_Cliente.SelectedItems.Count = 0 Then
            Mensagem = "Selecione ao menos uma conta para atribuir o responsável."
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Avancar, Nothing, "", System.Windows.TextAlignment.Center, False, True, False)
            Exit Sub
        End If
        ' Cast is lazy, so the selected items are read when the controller enumerates them.
        Contas = DataGrid_Cobranca_Cliente.SelectedItems.Cast(Of View_Financeiro_Cobranca_Passos)()
        Try
            Insere_Espera_Circular_Pesquisa()
            Await Controlador.Atribui_Responsavel_Contas_Cobranca(Contas, S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Ordem)
            ' Re-running the search makes the grid show the newly assigned responsible user.
            Await Controlador.Pesquisar_Contas_Em_Cobranca()
            Oculta_Espera_Circular_Pesquisa(Nothing)
        Catch ex As Exception
            ' The spinner is hidden on failure too, before the error message is shown.
            Oculta_Espera_Circular_Pesquisa(Nothing)
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Pegar_Cobranca, Nothing, "", System.Windows.TextAlignment.Center, False, True, False)
        End Try
    End Sub

End Class
