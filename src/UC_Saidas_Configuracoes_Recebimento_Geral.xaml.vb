' Code-behind for a settings control that finds its enclosing settings screen on demand, allows
' only integer keystrokes in the maximum-lines field, and opens a bank-account search from the
' account lookup field.
Imports System.Windows.Controls
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Funcoes

Public Class UC_Saidas_Configuracoes_Recebimento_Geral


    Dim _Tela_Pai As Tela_Saidas_Configuracoes

    ReadOnly Property Tela_Pai As Tela_Saidas_Configuracoes
        Get
            ' Looked up on first read and cached; while the lookup yields Nothing, it is retried
            ' on every read.
            If _Tela_Pai Is Nothing Then _Tela_Pai = Localiza_Visual_Parent(Of Tela_Saidas_Configuracoes)(Me, Nothing)
            Return _Tela_Pai
        End Get
    End Property

    Private Sub Maximo_Linha_Prod_PreviewTextInput(sender As Object, e As System.Windows.Input.TextCompositionEventArgs) Handles Maximo_Linha_Prod.PreviewTextInput
        ' An empty result from Verifica_Tecla_Integer marks the keystroke handled, so the typed
        ' text never reaches the box.
        If Verifica_Tecla_Integer(e.Text, False) = "" Then e.Handled = True
    End Sub

    Private Sub Conta_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Conta_Busca.Clicou_Lupa
        ' Depends on Tela_Pai being found, since its configuration and screens host the selection
        ' that Conta_Busca is passed to.
        Tela_Pai.Configuracao.Detalhe_Contas_Bancarias.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Contas Bancárias - Busca", Conta_Busca, Nothing, Conta_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New System.Windows.Thickness(200, 70, 200, 70), Conta_Busca, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub


End Class
