''' <summary>
''' Swaps cell templates when the services grid's sort changes, matching exact header text for three
''' columns: "Tecnico 1", "Tecnico 2" and "Serviços". For each column, sorting by its own code path
''' (Codigo_Tecnico1, Codigo_Tecnico2 or Codigo_Completo) selects that column's code-highlight
''' template, and any other sort path selects the name-highlight one. Only template columns are
''' handled. The Serviços column reuses the same Produtos template resources as the items control.
''' </summary>
Public Class UC_Importa_Ordem_Servico_Servicos

Private Sub DataGrid_Servicos_Utilizados_Alterou_Ordenacao(coluna As Object, e As JaltaRioControls.Alterou_OrdenacaoEventArgs) Handles DataGrid_Servicos_Utilizados.Alterou_Ordenacao

        If TypeOf e.Coluna Is JaltaRioControls.JaltaRioDataGridColuna_Template Then

            Dim col As JaltaRioControls.JaltaRioDataGridColuna_Template = e.Coluna

            If e.Coluna.Header = "Tecnico 1" Then

                If e.SortMemberPath = "Linha_Banco_Dados.Codigo_Tecnico1" Then

                    col.CellTemplate = Me.FindResource("Template_Tecnico1_Destaque_Codigo")

                Else

                    col.CellTemplate = Me.FindResource("Template_Tecnico1_Destaque_Nome")

                End If

            End If

            If e.Coluna.Header = "Tecnico 2" Then

                If e.SortMemberPath = "Linha_Banco_Dados.Codigo_Tecnico2" Then

                    col.CellTemplate = Me.FindResource("Template_Tecnico2_Destaque_Codigo")

                Else

                    col.CellTemplate = Me.FindResource("Template_Tecnico2_Destaque_Nome")

                End If

            End If

            If e.Coluna.Header = "Serviços" Then

                If e.SortMemberPath = "Linha_Banco_Dados.Codigo_Completo" Then

                    col.CellTemplate = Me.FindResource("Template_Produtos_Destaque_Codigo")

                Else

                    col.CellTemplate = Me.FindResource("Template_Produtos_Destaque_Nome")

                End If

            End If

        End If

    End Sub

End Class
