' Clears validation messages on two date ranges, one for products and services and one for prices,
' when a range's print checkbox is toggled or a new final date is picked. The owning
' Tela_Rel_Prod_Serv is searched up the visual tree on first read and cached.
Imports JaltaRio_Funcoes

Public Class UC_Rel_Prod_Serv_Avancado

    Private _Tela_Pai As Tela_Rel_Prod_Serv = Nothing

    Public Property Tela_Pai As Tela_Rel_Prod_Serv
        Get
            ' The search runs only while nothing is cached, so it repeats on each read until it
            ' yields a value.
            If (_Tela_Pai Is Nothing) Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Prod_Serv)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get

        Set(value As Tela_Rel_Prod_Serv)
            ' An assigned value skips the search; assigning Nothing makes the next read search
            ' again.
            _Tela_Pai = value
        End Set
    End Property

    ''' <summary>
    ''' Both Checked and Unchecked are handled, so any toggle clears both dates' messages.
    ''' </summary>
    Private Sub chk_Imprimir_Click(sender As Object, e As Windows.RoutedEventArgs) Handles chk_Imprimir.Unchecked, chk_Imprimir.Checked
        Prod_Serv_Dt_Inicial.Mensagem_Erro = ""
        Prod_Serv_Dt_Inicial.Mensagem_Atencao = ""
        Prod_Serv_Dt_Final.Mensagem_Erro = ""
        Prod_Serv_Dt_Final.Mensagem_Atencao = ""
    End Sub

    Private Sub chk_Imprimir_Precos_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles chk_Imprimir_Precos.Unchecked, chk_Imprimir_Precos.Checked
        Dt_Inicial_Precos.Mensagem_Erro = ""
        Dt_Inicial_Precos.Mensagem_Atencao = ""
        Dt_Final_Precos.Mensagem_Erro = ""
        Dt_Final_Precos.Mensagem_Atencao = ""
    End Sub

    Private Sub Dt_Final_Precos_Data_Selecionada_Changed(sender As Object, e As Windows.RoutedEventArgs) Handles Dt_Final_Precos.Data_Selecionada_Changed
        ' A warning without an error stays, since both are cleared only when an error exists.
        If Not (String.IsNullOrEmpty(Dt_Inicial_Precos.Mensagem_Erro)) Then
            Dt_Inicial_Precos.Mensagem_Erro = ""
            Dt_Inicial_Precos.Mensagem_Atencao = ""
        End If
    End Sub

    Private Sub Prod_Serv_Dt_Final_Data_Selecionada_Changed(sender As Object, e As Windows.RoutedEventArgs) Handles Prod_Serv_Dt_Final.Data_Selecionada_Changed
        ' Same rule as for the price range.
        If Not (String.IsNullOrEmpty(Prod_Serv_Dt_Inicial.Mensagem_Erro)) Then
            Prod_Serv_Dt_Inicial.Mensagem_Erro = ""
            Prod_Serv_Dt_Inicial.Mensagem_Atencao = ""
        End If
    End Sub
End Class
