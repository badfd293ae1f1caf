' Code-behind for a settings panel: keeps the maximum-lines value within 0 to 1000 on focus loss
' and drives a dismissible notice grid from a stored per-notice flag.
Imports System.Windows
Imports S9_Classes

Public Class UC_Saidas_Configuracoes_ProdServ_Geral

    Private Sub Maximo_Linhas_LostFocus(sender As Object, e As RoutedEventArgs) Handles Maximo_Linhas.LostFocus

        Dim Minimo_Linha_Produto_Saida As Decimal = 0
        ' A negative value resets to 100 rather than to the lower bound, e.g. -5 becomes 100; zero
        ' itself is kept.
        If Maximo_Linhas.Valor < Minimo_Linha_Produto_Saida Then
            Maximo_Linhas.Valor = 100
        End If

        Dim Maximo_Linha_Produto_Saida As Decimal = 1000
        ' Values above the limit are capped, e.g. 1500 becomes 1000.
        If Maximo_Linhas.Valor > Maximo_Linha_Produto_Saida Then
            Maximo_Linhas.Valor = 1000
        End If

    End Sub

    Private Sub UC_Saidas_Configuracoes_ProdServ_Geral_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' The static local persists per instance, so setup runs only on the first Loaded event,
        ' even if the control is loaded again.
        Static Load As Boolean = False
        If Load = True Then Exit Sub
        Load = True

        'Mensagem Funcionarios
        JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Produtos_Sem_Carga_Tributaria, Not Classe_Avisos_Temporarios_Funcionarios.Exibir_Funcao(Classe_Avisos_Temporarios_Funcionarios.Avisos_Funcoes.Grid_Produtos_Sem_Carga_Tributaria), Visibility.Collapsed, Nothing)

    End Sub

    Private Sub B_Exibir_Mensagem_Produtos_Sem_Carga_Tributaria_Click(sender As Object, e As RoutedEventArgs) Handles B_Exibir_Mensagem_Produtos_Sem_Carga_Tributaria.Click
        'Gravando que não é para exibir
        Classe_Avisos_Temporarios_Funcionarios.Atualizar_Funcao(Classe_Avisos_Temporarios_Funcionarios.Avisos_Funcoes.Grid_Produtos_Sem_Carga_Tributaria, True)
        JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Produtos_Sem_Carga_Tributaria, False, Visibility.Collapsed, Nothing)
    End Sub

End Class
