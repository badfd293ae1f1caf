''' <summary>
''' Swaps the cell template of the "Produtos / Serviços" column whenever the items grid's sort
''' changes. Sorting by Linha_Banco_Dados.Codigo_Completo selects the code-highlight template, and
''' any other sort path selects the name-highlight one. Only template columns are handled, headers
''' must match exactly, and other columns keep their templates.
''' </summary>
Public Class UC_Importa_Ordem_Servico_Itens_Utilizados

Private Sub DataGrid_Itens_Utilizados_Alterou_Ordenacao(coluna As Object, e As JaltaRioControls.Alterou_OrdenacaoEventArgs) Handles DataGrid_Itens_Utilizados.Alterou_Ordenacao

        If TypeOf e.Coluna Is JaltaRioControls.JaltaRioDataGridColuna_Template Then

            Dim col As JaltaRioControls.JaltaRioDataGridColuna_Template = e.Coluna

            If e.Coluna.Header = "Produtos / Serviços" Then

                If e.SortMemberPath = "Linha_Banco_Dados.Codigo_Completo" Then

                    col.CellTemplate = Me.FindResource("Template_Produtos_Destaque_Codigo")

                Else

                    col.CellTemplate = Me.FindResource("Template_Produtos_Destaque_Nome")

                End If

            End If

        End If

    End Sub

End Class
