Imports S9_Classes

Public Class UC_Saidas_Configuracoes_Geral_Funcionamento

    Private Sub UC_Saidas_Configuracoes_Geral_Funcionamento_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        'Variável que vai servir para organizar a questão de somente um ser selecionado
        Dim Grupo_Balanca = "Balanca_" & Now.TimeOfDay.TotalMilliseconds.ToString

        ' Time-based name keeps the scale choice separate from other copies of this panel in the
        ' window.
        Balanca_Toledo.GroupName = Grupo_Balanca
        Balanca_Elgin.GroupName = Grupo_Balanca

    End Sub

End Class
