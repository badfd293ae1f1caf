' Code-behind for the selected-entries grid in the bank account identification screen. It finds
' its host screen lazily, and on a sort change it swaps a template column's cell template.
Imports S9_Classes
Imports JaltaRioControls
Imports System.Windows.Controls.Primitives
Imports S9_Classe_Dados
Imports System.Windows.Media.Animation

Public Class UC_Conta_Bancaria_Identificacao_Lancamentos_Selecionados_v2

    Private _Tela_Pai As BankAccountIdentificationScreen
    ''' <summary>
    ''' Finds the nearest BankAccountIdentificationScreen ancestor and caches it. The search runs
    ''' again on each call while the result is still Nothing.
    ''' </summary>
    Public ReadOnly Property Tela_Pai As BankAccountIdentificationScreen
        Get
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of BankAccountIdentificationScreen)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
    End Property

#Region " Colunas do Grid "
    Private Sub DataGrid_Lancamentos_Selecionados_Alterou_Ordenacao(coluna As Object, e As Alterou_OrdenacaoEventArgs) Handles DataGrid_Lancamentos_Selecionados.Alterou_Ordenacao
        If TypeOf e.Coluna Is JaltaRioDataGridColuna_Template Then
            Dim CT As JaltaRioDataGridColuna_Template = DirectCast(e.Coluna, JaltaRioDataGridColuna_Template)
            ' Sorting by "Codigo_Conta" highlights the account code, and any other member path
            ' highlights the name.
            If e.SortMemberPath = "Codigo_Conta" Then
                CT.CellTemplate = Me.FindResource("Template_Conta_Destaque_Codigo")
            Else
                CT.CellTemplate = Me.FindResource("Template_Conta_Destaque_Nome")
            End If
        End If
    End Sub
#End Region

End Class
