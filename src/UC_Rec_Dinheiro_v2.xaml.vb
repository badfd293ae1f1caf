' WPF user control whose buttons each add the parent controller's Valor_Faltante onto one value
' field of the controller's Linha. The fields are Dinheiro_Valor, Conta_Bancaria_Valor,
' Conta_Caderno_Valor and Vale_Valor. Every handler reaches the controller through Tela_Pai, so it
' needs an ancestor ReceiptPaymentScreen.
Imports System.Windows
Imports JaltaRio_Classe_Dados
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

Partial Public Class UC_Rec_Dinheiro_v2
    Inherits Global.System.Windows.Controls.UserControl

    Private _Tela_Pai As ReceiptPaymentScreen
    Public Property Tela_Pai As ReceiptPaymentScreen
        Get
            ' While the field is Nothing, each access searches the visual tree again for an
            ' ancestor ReceiptPaymentScreen; once one is found it is cached.
            If _Tela_Pai Is Nothing Then _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of ReceiptPaymentScreen)(Me, Nothing)
            Return _Tela_Pai
        End Get
        Set(value As ReceiptPaymentScreen)
            _Tela_Pai = value
        End Set
    End Property

    Private Sub B_Total_Dinheiro_Click(sender As Object, e As RoutedEventArgs) Handles B_Total_Dinheiro.Click

        With Tela_Pai.Controlador.Linha
            ' The amount is added rather than replaced. For example, 30 already entered plus a
            ' Valor_Faltante of 20 gives 50.
            .Dinheiro_Valor = .Dinheiro_Valor + Tela_Pai.Controlador.Valor_Faltante
        End With

        B_Total_Dinheiro.Focus()

    End Sub

    Private Sub B_Total_Conta_Bancaria_Click(sender As Object, e As RoutedEventArgs) Handles B_Total_Conta_Bancaria.Click

        With Tela_Pai.Controlador.Linha
            .Conta_Bancaria_Valor = .Conta_Bancaria_Valor + Tela_Pai.Controlador.Valor_Faltante
        End With

        B_Total_Conta_Bancaria.Focus()

    End Sub

    Private Sub B_Total_Conta_Caderno_Click(sender As Object, e As RoutedEventArgs) Handles B_Total_Conta_Caderno.Click

        With Tela_Pai.Controlador.Linha
            .Conta_Caderno_Valor = .Conta_Caderno_Valor + Tela_Pai.Controlador.Valor_Faltante
        End With

        B_Total_Conta_Caderno.Focus()

    End Sub

    Private Sub B_Total_Vales_Click(sender As Object, e As RoutedEventArgs) Handles B_Total_Vales.Click

        With Tela_Pai.Controlador.Linha
            .Vale_Valor = .Vale_Valor + Tela_Pai.Controlador.Valor_Faltante
        End With

        B_Total_Vales.Focus()

    End Sub

    Private Sub Conta_Banc_Busca_Clicou_Lupa() Handles Conta_Banc_Busca.Clicou_Lupa

        ' The arguments are positional, so their order must match Selecionar's parameter list.
        Tela_Pai.Controlador.Detalhe_Conta_Bancaria.Selecionar(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Contas Bancárias - Busca", Consolidado, Nothing, "", Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")

    End Sub

    Dim Popup_Ajuda_Conta_Caderno As Ajuda_Conta_Caderno
    Private Sub B_Ajuda_Conta_Caderno_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Conta_Caderno.MouseUp

        ' A new popup is created only when none exists or the last one has closed, so clicks while
        ' it is open do nothing.
        If Popup_Ajuda_Conta_Caderno Is Nothing OrElse Popup_Ajuda_Conta_Caderno.Situacao = JaltaRioPopup_Situacao.Fechada Then
            Popup_Ajuda_Conta_Caderno = New Ajuda_Conta_Caderno
            Popup_Ajuda_Conta_Caderno.Mostrar(Me, B_Ajuda_Conta_Caderno)
        End If

    End Sub

End Class
