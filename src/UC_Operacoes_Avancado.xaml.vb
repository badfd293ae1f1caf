' Code-behind for a control that opens help popups from two buttons and ticks
' Fornec_Sobrescrever_Ultimo when Gravar_Fornecedor is checked and the parent screen's current
' line has no supplier; Tela_Pai must be set before that checkbox is used.
Imports System.Windows
Imports System.Windows.Input

Public Class UC_Operacoes_Avancado

    Public Property Tela_Pai As Tela_Operacoes

    Private Sub B_Ajuda_Confirmar_Entrada_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Confirmar_Entrada.MouseUp
        ' The Static variable keeps the popup across clicks, so a new one opens only when none
        ' exists or the last was closed, and repeated clicks never stack popups.
        Static Ajuda_Confirmar_Entrada As Ajuda_Confirmar_Entrada_Op_Entrada
        If Ajuda_Confirmar_Entrada Is Nothing OrElse Ajuda_Confirmar_Entrada.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            Ajuda_Confirmar_Entrada = New Ajuda_Confirmar_Entrada_Op_Entrada
            Ajuda_Confirmar_Entrada.Mostrar(Me, Me.B_Ajuda_Confirmar_Entrada, Nothing)
        End If
    End Sub

    Private Sub B_Ajuda_Gravar_Preco_Venda_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Gravar_Preco_Venda.MouseUp
        ' Same reuse rule as the entry-confirmation help popup.
        Static Ajuda_Gravar_Preco_Venda As Ajuda_Gravar_Preco_Venda_Op_Entrada
        If Ajuda_Gravar_Preco_Venda Is Nothing OrElse Ajuda_Gravar_Preco_Venda.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            Ajuda_Gravar_Preco_Venda = New Ajuda_Gravar_Preco_Venda_Op_Entrada
            Ajuda_Gravar_Preco_Venda.Mostrar(Me, Me.B_Ajuda_Gravar_Preco_Venda, Nothing)
        End If
    End Sub

    Private Sub UC_Operacoes_Avancado_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The Static flag lets only the first Loaded event pass, since WPF can raise Loaded again
        ' when the control re-enters the visual tree.
        Static carregado_uma_vez = False

        If carregado_uma_vez Then Exit Sub

        carregado_uma_vez = True

    End Sub

    Private Sub Gravar_Fornecedor_Checked() Handles Gravar_Fornecedor.Checked

        ' A Nothing or empty supplier both count as missing.
        If String.IsNullOrEmpty(Tela_Pai.Controlador.Linha.E_Fornecedor_Prod_Serv) Then

            Me.Fornec_Sobrescrever_Ultimo.IsChecked = True

        End If

    End Sub


End Class
