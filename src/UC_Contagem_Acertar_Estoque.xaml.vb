' Code-behind for a stock-count adjustment control that zeroes items not yet entered, after
' confirmation, and shows a help popup. A click opens a confirmation dialog; its completion event
' runs the zeroing on the parent screen's count controller inside a progress window. Tela_Pai must
' be set before either button is used.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Funcoes

Partial Public Class UC_Contagem_Acertar_Estoque
    ''' <summary>
    ''' WithEvents lets the handler below receive Dialogo_Concluido; each click replaces it with a
    ''' new dialog.
    ''' </summary>
    WithEvents _Dialogo_Comfirmar As Dialogo
    Private _Tela_Pai As Tela_Contagem_Estoque
    Private _ajudaDiferencas As Ajuda_Diferencas_Contagem

    Public Property Tela_Pai As Tela_Contagem_Estoque
        Get
            Return _Tela_Pai
        End Get
        Set(value As Tela_Contagem_Estoque)
            _Tela_Pai = value
        End Set
    End Property

    Private Sub B_Colocar_Zero_Nao_Digitados_Click(sender As Object, e As RoutedEventArgs) Handles B_Colocar_Zero_Nao_Digitados.Click
        _Dialogo_Comfirmar = New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Essa operação não poderá ser desfeita, deseja prosseguir?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Colocar_Zero_Nao_Digitados, False, "", True, False)
    End Sub

    Private Async Sub _Dialogo_Comfirmar_Dialogo_Concluido(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs) Handles _Dialogo_Comfirmar.Dialogo_Concluido
        If e.Resultado = "Sim" Then
            ' Only the filtered items are zeroed, through the parent screen's controller.
            Dim asd = Sub() Tela_Pai.Controlador_Contagem.Colocar_Zero_Para_Nao_Digitados(Classe_Contagem_Estoque.Enum_Tipo_Zerar_Estoque.Filtrados)
            Await Processos.Processo.Fazer_Processo_Com_Prossecor_Window(asd, "Colocando itens não digitados como zero", Nothing, Tela_Pai.Tela_Raiz, False)
        End If
    End Sub

    Private Sub B_Ajuda_Diferencas_Contagem_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Diferencas_Contagem.MouseUp
        ' A new popup is created only when none exists or the last one is closing or closed, so
        ' repeated clicks never stack popups.
        If _ajudaDiferencas Is Nothing OrElse _ajudaDiferencas.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechando_Fechado Then
            _ajudaDiferencas = New Ajuda_Diferencas_Contagem
            _ajudaDiferencas.Mostrar(Me, B_Ajuda_Diferencas_Contagem, Nothing)
        End If
    End Sub

End Class
