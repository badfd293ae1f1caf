' Screen that, when loaded, initializes its controller, then fetches the latest record, then
' switches the slider menu to the save panel and puts focus on that panel's Tipo field.
Partial Public Class ClassificacaoAbcScreen
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    Private Async Sub Carregar_Tela()

        Await Controlador.Inicializar()
        Await Controlador.Consultar_Ultimo()

        Dim UC = Me.Slider_Menu.Retorna_UserControl(Of UC_Classificacao_Produtos_ABC_Gravar)()
        Me.Slider_Menu.Seleciona_UserControl(Of UC_Classificacao_Produtos_ABC_Gravar)(Nothing, Nothing)
        UC.Tipo.Focus()

    End Sub

End Class
