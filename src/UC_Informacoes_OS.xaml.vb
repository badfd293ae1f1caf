' A user control that finds its enclosing Tela_Informacoes in the visual tree and routes its
' actions through that parent's Controlador. The Remontar button, or F10, calls Limpar_Movimentos;
' the Filial_Busca magnifier opens the "Filiais - Busca" selection bound to Filial_Busca's text;
' choosing a final date clears the initial date's messages.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Funcoes.Arvore_Visual

Public Class UC_Informacoes_OS

    Public ReadOnly Property Tela_Pai As Tela_Informacoes
        Get
            ' A Static local in an instance property is kept per instance, so the tree walk runs
            ' until a parent is found and then stays cached; a Nothing result is retried on the
            ' next access.
            Static p_tela_pai As Tela_Informacoes = Nothing
            If p_tela_pai Is Nothing Then
                p_tela_pai = Localiza_Visual_Parent(Of Tela_Informacoes)(Me, Nothing)
            End If
            Return p_tela_pai
        End Get
    End Property

#Region "Botões"

    Private Sub Button_Remontar_Click() Handles Button_Remontar.Click

        Remontar_Pesquisa()

    End Sub

#End Region

#Region "Remontar Pesquisa"

    Private Async Sub Remontar_Pesquisa()
        Tela_Pai.Controlador.Limpar_Movimentos()


    End Sub

#End Region

#Region "Teclado"

    Private Sub UC_Informacoes_OS_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' WPF reports F10 through SystemKey, not Key, because Windows treats it as a menu key.
        If e.SystemKey = Key.F10 Then
            ' Marking it handled stops the default menu activation.
            e.Handled = True

            Button_Remontar.Focus()

            Button_Remontar_Click()
        End If

    End Sub

#End Region

#Region "Lupas"

    Private Sub Filial_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Filial_Busca.Clicou_Lupa

        Tela_Pai.Controlador.Detalhe_Filial_Movimento.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Filiais - Busca", Filial_Busca,
                Nothing, Filial_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Nothing, False, False,
                S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")

    End Sub

#End Region

#Region "Data Final"

    Private Sub Data_Final_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Data_Final.Data_Selecionada_Changed

        ' The warning is only reset along with an existing error message.
        If Not String.IsNullOrEmpty(Data_Inicial.Mensagem_Erro) Then
            Data_Inicial.Mensagem_Erro = ""
            Data_Inicial.Mensagem_Atencao = ""
        End If

    End Sub

#End Region

End Class
