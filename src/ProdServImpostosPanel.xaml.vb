Imports JaltaRioControls

''' <summary>
''' Taxes tab of the products screen (bound to the products controller): tax classes of exits and
''' entries, origin, NCM (goods) or NBS (services) with their registers, SPED item type, EX TIPI,
''' NVE and the service classification code. A pinned label keeps its field for the next new
''' product (Guarda_Dados_Persistentes / Retorna_Dados_Persistentes).
''' </summary>
Public Class ProdServImpostosPanel

    Public Property Tela_Pai As Tela_ProdServ

    Private _Aux_Origem As Object
    Private _Aux_NCM As Object
    Private _Aux_NBS As Object

    Public Sub Guarda_Dados_Persistentes()
        If Label_Origem.Pinado Then _Aux_Origem = Origem.SelectedValue
        If Label_NCM.Pinado Then _Aux_NCM = DataContext.Detalhe_NCM.Valor_Chave
        If Label_NBS.Pinado Then _Aux_NBS = DataContext.Detalhe_NBS.Valor_Chave
    End Sub

    ''' <summary>Must follow Guarda_Dados_Persistentes.</summary>
    Public Sub Retorna_Dados_Persistentes()
        If Label_Origem.Pinado Then Origem.SelectedValue = _Aux_Origem
        If Label_NCM.Pinado Then DataContext.Detalhe_NCM.Valor_Chave = _Aux_NCM
        If Label_NBS.Pinado Then DataContext.Detalhe_NBS.Valor_Chave = _Aux_NBS
    End Sub

    Private Sub Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Classe_Imposto_Saida.Clicou_Lupa, Busca_Classe_Imposto_Entrada.Clicou_Lupa, NCM.Clicou_Lupa, NBS.Clicou_Lupa

        Dim Campo = DirectCast(sender, JaltaRioTextBox)
        Dim Detalhe As Object
        Dim Titulo As String
        If Campo Is Busca_Classe_Imposto_Saida Then
            Detalhe = DataContext.Detalhe_Classe_Imposto_Saida
            Titulo = "Classes de Impostos de Saída - Busca"
        ElseIf Campo Is Busca_Classe_Imposto_Entrada Then
            Detalhe = DataContext.Detalhe_Classe_Imposto_Entrada
            Titulo = "Classes de Impostos de Entrada - Busca"
        ElseIf Campo Is NCM Then
            Detalhe = DataContext.Detalhe_NCM
            Titulo = "NCM - Busca"
        Else
            Detalhe = DataContext.Detalhe_NBS
            Titulo = "NBS - Busca"
        End If

        Detalhe.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Titulo, Campo, Nothing, Campo.Text)

    End Sub

    Private Sub Adicionar_Click(sender As Object, e As RoutedEventArgs) Handles NCM_Adicionar.Click, NBS_Adicionar.Click

        Dim Do_NCM = sender Is NCM_Adicionar
        Dim Detalhe As Object = If(Do_NCM, DataContext.Detalhe_NCM, DataContext.Detalhe_NBS)
        Detalhe.Cadastro_Basico(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, New S9_Utilitarios_Dados.UC_Cadastro_Basico_Inativo, If(Do_NCM, "NCM", "NBS"), If(Do_NCM, NCM, NBS))

    End Sub

    Private Sub Ajuda_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Sintegra_NFe_Sped.MouseUp, B_Ajuda_Sintegra_NFe_Sped_Origem.MouseUp, B_Ajuda_Sintegra_NFe_Sped_Servicos.MouseUp

        Dim Texto As String
        If sender Is B_Ajuda_Sintegra_NFe_Sped_Origem Then
            Texto = "Origem da mercadoria, informada na nota fiscal (NF-e) e nos arquivos do Sintegra e do SPED."
        ElseIf sender Is B_Ajuda_Sintegra_NFe_Sped Then
            Texto = "Nomenclatura Comum do Mercosul do produto, obrigatória na nota fiscal (NF-e) e usada nos arquivos do Sintegra e do SPED."
        Else
            Texto = "Nomenclatura Brasileira de Serviços, usada na nota fiscal de serviço e no SPED."
        End If

        Dim Ajuda As New JaltaRioPopup With {.Titulo = "Ajuda", .BorderBrush = Brushes.Black, .BorderThickness = New Thickness(3), .Padding = New Thickness(15),
                                             .Content = New TextBlock With {.Text = Texto, .MaxWidth = 400, .TextWrapping = TextWrapping.Wrap, .FontSize = 14}}
        Ajuda.Mostrar(Me, sender)

    End Sub

End Class
