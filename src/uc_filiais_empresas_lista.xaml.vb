Imports System.Data.Entity
Imports S9_Classe_Dados
Imports S9_Classes

''' <summary>
''' A one-line list of the company's active branches (code - name, in code order), read when the list is first shown,
''' so the branch codes of a grid beside it can be read.
''' </summary>
Public Class uc_filiais_empresas_lista

    Private Sub uc_filiais_empresas_lista_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        If Lista_Filiais.ItemsSource IsNot Nothing Then Return

        Dim Controlador As New Classe_Filial(True)
        Lista_Filiais.ItemsSource = Controlador.Contexto_Lista.Set(Of Filiais)().AsNoTracking().
            Where(Function(F) Not F.Inativo).OrderBy(Function(F) F.Codigo.Length).ThenBy(Function(F) F.Codigo).ToList()

    End Sub

End Class
