' Lets five click handlers switch the tab control to fixed pages, indexes 0 to 4. On load it
' copies the X offset of the tab control's first transform into the root element's left and right
' margins and keeps the top and bottom margins. First throws if the tab control has no transforms,
' so at least one must exist when the screen loads.
Partial Public Class Tela_NFe_Configurar
#Region "Propriedades"
    Private State As Boolean = True
#End Region

#Region "Métodos da tela"
    Private Sub Tela_NFe_Configurar_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Tela_Raiz.Margin = New Thickness(TC_Telas_Ajustadas.Transforms.First.X, Tela_Raiz.Margin.Top, TC_Telas_Ajustadas.Transforms.First.X, Tela_Raiz.Margin.Bottom)
    End Sub
#End Region

#Region "Métodos de navegação dos tabs"
    Private Sub B_Dados_NFe_Click(sender As Object, e As RoutedEventArgs)
        TC_Telas_Ajustadas.SelectedIndex = 0
    End Sub

    Private Sub B_Certificado_Digital_Click(sender As Object, e As RoutedEventArgs)
        TC_Telas_Ajustadas.SelectedIndex = 1
    End Sub

    Private Sub B_Configurar_Caminhos_Click(sender As Object, e As RoutedEventArgs)
        TC_Telas_Ajustadas.SelectedIndex = 2
    End Sub

    Private Sub B_Configurar_Tipo_Emissao_Click(sender As Object, e As RoutedEventArgs)
        TC_Telas_Ajustadas.SelectedIndex = 3
    End Sub

    Private Sub B_Config_Servico_Click(sender As Object, e As RoutedEventArgs)
        TC_Telas_Ajustadas.SelectedIndex = 4
    End Sub

#End Region

End Class
