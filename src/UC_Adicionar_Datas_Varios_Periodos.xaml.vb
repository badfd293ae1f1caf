' Lets the user pick a start and end date, validate them, and append the range to the parent
' report screen's controller list. Tela_Pai is located lazily from the visual tree, and every
' parent access in the add path goes through it. Adding succeeds only if both dates are filled,
' start is not after end, and the exact pair is not already listed. The control then animates out
' and returns focus to the parent's add button. Escape and the back button raise
' Fechou_Sem_Adicionar instead.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Threading
Imports S9_Classes
Imports S9_Funcoes

Public Class UC_Adicionar_Datas_Varios_Periodos

    Public Event Data_Adicionada(Data As Classe_Vendas_Por_Periodo_Relatorio_Datas)
    Public Event Fechou_Sem_Adicionar()
    Dim _Tela_Pai As Tela_Rel_Vendas_Varios_Periodos_Sintetico

    Public Property Tela_Pai As Tela_Rel_Vendas_Varios_Periodos_Sintetico
        Get
            ' Searches ancestors only while the cached field is Nothing, so a failed lookup is
            ' retried on the next access and a value assigned through the setter is kept.
            If _Tela_Pai Is Nothing Then _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Vendas_Varios_Periodos_Sintetico)(Me, Nothing)
            Return _Tela_Pai
        End Get
        Set(value As Tela_Rel_Vendas_Varios_Periodos_Sintetico)
            _Tela_Pai = value
        End Set
    End Property

    Private Sub UC_Adicionar_Datas_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Dtp_Inicial.Focus()

    End Sub

    Private Sub B_Adicionar_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar.Click
        ' Clears errors left by an earlier attempt so only the current failure stays marked.
        Funcoes.Limpa_Mensagens_Erro(Me)

        If (Dtp_Inicial.Data_Selecionada Is Nothing) Then
            Dtp_Inicial.Mensagem_Erro = "O campo 'Data Inicial' deve ser preenchido. Favor corrigir."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", "O campo 'Data Inicial' deve ser preenchido. Favor corrigir.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Dtp_Inicial)
            Exit Sub

        End If

        If (Dtp_Final.Data_Selecionada Is Nothing) Then
            Dtp_Final.Mensagem_Erro = "O campo 'Data Final' deve ser preenchido. Favor corrigir."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", "O campo 'Data Final' deve ser preenchido. Favor corrigir.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Dtp_Final)
            Exit Sub

        End If

        ' Both dates are known to be set here. Only a strictly later start is rejected, so 05 to
        ' 05 passes but 10 to 05 fails.
        If ((Dtp_Inicial.Data_Selecionada IsNot Nothing) And (Dtp_Final.Data_Selecionada IsNot Nothing) AndAlso Dtp_Inicial.Data_Selecionada > Dtp_Final.Data_Selecionada) Then
            Dtp_Inicial.Mensagem_Erro = "O campo 'Data Inicial' não pode ser superior ao campo 'Data Final'. Favor corrigir."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", "O campo 'Data Inicial' não pode ser superior ao campo 'Data Final'. Favor corrigir.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Dtp_Inicial)
            Exit Sub

        End If

        Dim nova_data As New Classe_Vendas_Por_Periodo_Relatorio_Datas
        nova_data.Data_Final = Dtp_Final.Data_Selecionada
        nova_data.Data_Inicial = Dtp_Inicial.Data_Selecionada

        ' A range counts as a duplicate only when both ends match, so 01–10 is still added when
        ' 01–15 exists.
        Dim Ja_Existe_Na_Lista = (From L In Tela_Pai.Controlador.Lista_Datas Where L.Data_Inicial = nova_data.Data_Inicial And L.Data_Final = nova_data.Data_Final).Count > 0


        If (Ja_Existe_Na_Lista) Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", "O intervalo de datas já esta na lista.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Dtp_Inicial)
            Exit Sub
        End If

        Tela_Pai.Controlador.Adicionar_Datas(nova_data)

        ' Runs after the controller has the new range. The callback puts focus back on the
        ' parent's add button.
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() Tela_Pai.B_Adicionar_Data.Focus(), False, Nothing)

    End Sub

    Private Sub UC_Adicionar_Datas_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front so Escape is consumed. Other keys are reset below and keep
        ' routing.
        e.Handled = True
        Select Case e.Key

            Case Key.Escape
                RaiseEvent Fechou_Sem_Adicionar()

            Case Else
                e.Handled = False

        End Select
    End Sub


    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click
        RaiseEvent Fechou_Sem_Adicionar()
    End Sub

End Class
