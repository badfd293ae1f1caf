' Shows the configured employee notices in _Grid_Avisos and saves them. On Loaded, when the parent
' and its controllers exist, an empty notice list is first filled through Criar and then bound to
' the grid. Gravar_Avisos saves the whole list and then marks the save.
Imports S9_Classes
Imports JaltaRio_Funcoes
Imports S9_Funcoes

Partial Public Class Tela_Funcionarios_Avisos
    Inherits System.Windows.Controls.UserControl

#Region "Variáveis"

    Public _Tela_Funcionario As Tela_Funcionarios
    Public _Imagem_Funcionario As Classe_Imagens

    Dim _processo_atual_ As Processo_Controle

#End Region

#Region "Carregando Estrutura de Telas"

    Private WithEvents _Dialogo_Modal As Dialogo

    Private Sub Tela_Carregada(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        If _Tela_Pai IsNot Nothing AndAlso _Tela_Pai.Controlador IsNot Nothing AndAlso _Tela_Pai.Controlador.Controlador_Funcionarios IsNot Nothing Then

            If _Tela_Pai.Controlador.Controlador_Configuracoes_Avisos.Lista_Objeto_Selecionado.Count = 0 Then
                _Tela_Pai.Controlador.Controlador_Configuracoes_Avisos.Criar()

            End If

            ' Carrega os avisos configurados
            _Grid_Avisos.ItemsSource = _Tela_Pai.Controlador.Controlador_Configuracoes_Avisos.Lista_Objeto_Selecionado

            ' Tooltip em campos
            Atribui_Tooltips()

            'Minhas permissões em tela
            Permissoes()

        End If

    End Sub

#End Region

#Region "Gravação"

    Private Async Sub Gravar_Avisos()

        Try

            Await Tela_Pai.Controlador.Controlador_Configuracoes_Avisos.Gravar_Lista()

            ' Reached only when Gravar_Lista completes without throwing; the button then shows the
            ' saved state and _DChecker is started again.
            B_Gravar.Mostrar_Gravado()
            _DChecker.Start()

        Catch ex As Exception

            ' Any save failure is shown in a modal dialog with the exception message, and the
            ' method returns without marking anything as saved.
            Dialogo.Exibir(Grid_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Voltar, Nothing, "", System.Windows.TextAlignment.Center, False, True, False)

        End Try

    End Sub

#End Region

End Class
