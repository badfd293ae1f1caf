' Loads employees sorted by Proximo_Aniversario when the control loads and shows them in
' lstFuncionarios. It reloads when a Funcionarios entity is passed to Recarregar_Form.
Imports System.Windows
Imports System.Windows.Input
Public Class UC_Funcionarios_Aniversariantes

    Private Async Sub Me_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Await Pesquisa_Aniversariantes()
    End Sub

    Async Function Pesquisa_Aniversariantes() As Task
        Dim Orderby As New List(Of S9_Utilitarios_Dados.OrderBy)
        ' Sorts descending on Proximo_Aniversario. The first argument of Pesquisar_Funcionario is
        ' left at its default.
        Orderby.Add(New S9_Utilitarios_Dados.OrderBy(S9_Utilitarios_Dados.OrderBy.order.desc, "Proximo_Aniversario"))
        Dim Lista = Await Controlador.Pesquisar_Funcionario(, Orderby)

        ' With no employees the whole panel is collapsed. It is shown again when a later reload
        ' finds employees.
        If Lista.Count = 0 Then
            Me.Tela_Raiz.Visibility = Windows.Visibility.Collapsed
        Else
            Me.Tela_Raiz.Visibility = Windows.Visibility.Visible
        End If

        ' The list is assigned even when empty, so items from an earlier load are replaced.
        lstFuncionarios.Itens = Lista

    End Function

    Private Sub Lista_Class_Pressionou_ENTER(e As KeyEventArgs) Handles lstFuncionarios.PressionouEnter
        MessageBox.Show("Pressionou enter")
    End Sub

    Private Sub MeSender_Frame_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded

    End Sub


    Sub Recarregar_Form(ByVal entidade As Object)
        If TypeOf entidade Is Funcionarios Then
            ' Any other entity type is ignored. The reload is started without being awaited.
            Call Pesquisa_Aniversariantes()
        End If
    End Sub

End Class
