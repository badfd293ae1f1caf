''' <summary>
''' Holds an integer header id and an editing user control whose events this class can handle; on
''' unload it passes the controller to Liberar_Forms and then sets it to Nothing.
''' </summary>
Public Class Tela_NFe_Carta_Correcao

#Region "Propriedades"
    Public Property Id_NFe_Cabecalho As Integer

    '--------------------------------- Lógica do DataGrid de Edição/Nova Carta de Correção
    Public WithEvents _UC_Edicao As UC_Incluir_Editar_Carta_Correcao
#End Region

#Region "Métodos da Tela"
    Private Sub Tela_NFe_Carta_Correcao_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        S9_Rotinas.Rotinas_Gerais.Liberar_Forms(Controlador)

        Controlador = Nothing
    End Sub
#End Region

End Class
