' Provides lookups for the eight "detail" text boxes on a service-order maintenance screen,
' working through the parent screen's controller. When a detail box loses focus, two configuration
' switches are checked. If both are on, the controller is asked whether a service order with that
' detail value exists, and the matching search button and border are shown or collapsed. Clicking
' a search button builds a fresh import screen, seeds its filter with the typed detail and runs
' the search. When that screen raises Copiar_Detalhes_OS, all eight details of the chosen order
' are written into the parent controller's current line.
Imports System.Windows
Imports JaltaRio_Funcoes
Imports S9_Classe_Dados

Public Class UC_Movimento_Ordem_Servico_Manutencao_Detalhes
    ''' <summary>
    ''' Must be assigned before any event can fire, because every handler here reaches through
    ''' Tela_Pai.Controlador or its Tela_Raiz and Tela_Em_Si without a null check.
    ''' </summary>
    Property Tela_Pai As Tela_Movimento_Ordem_Servico_Manutencao

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on _Tela_Importa_OS_Copiar_Detalhes_OS follows
    ''' whichever instance is stored here. Each search click assigns a new instance, which detaches
    ''' the handler from the previous one, so only the most recently opened import screen can copy
    ''' details back.
    ''' </summary>
    Private WithEvents _Tela_Importa_OS As ServiceOrderImportScreen

    ''' <summary>
    ''' Detail 1 has two gates. When EXIBIR_DETALHE1 is off, or DETALHE_1_FAZER_BUSCA is off, the
    ''' handler returns without touching visibility, so the button and border keep whatever state
    ''' they already had.
    ''' </summary>
    Private Sub Detalhe_1_Text_LostFocus(sender As Object, e As RoutedEventArgs) Handles Detalhe_1_Text.LostFocus
        If Tela_Pai.Controlador.Controlador_Configuracao_Geral.EXIBIR_DETALHE1 Then
            If Not Tela_Pai.Controlador.Controlador_Configuracao.DETALHE_1_FAZER_BUSCA Then Exit Sub

            ' The lookup is keyed by the Detalhes_OS member and the raw box text, untrimmed. For
            ' example, typing a value that the controller finds makes the search button and its
            ' border visible, and a value it does not find collapses them both.
            If Tela_Pai.Controlador.Existe_OS_Detalhe(S9_Classes.Classe_Saida_Tela_Ordem_Servico.Detalhes_OS.Detalhe_1, Detalhe_1_Text.Text) Then
                SetVisibilidade_Atual(B_Pesquisar_Detalhe1, Windows.Visibility.Visible)
                SetVisibilidade_Atual(Borda_Detalhe1, Windows.Visibility.Visible)
            Else
                ' Collapsed rather than Hidden, so in WPF the button and border also give up their
                ' layout space instead of leaving a gap.
                SetVisibilidade_Atual(B_Pesquisar_Detalhe1, Windows.Visibility.Collapsed)
                SetVisibilidade_Atual(Borda_Detalhe1, Windows.Visibility.Collapsed)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Follows the same gate-then-lookup sequence as detail 1, but reads the EXIBIR_DETALHE2 and
    ''' DETALHE_2_FAZER_BUSCA switches and passes Detalhes_OS.Detalhe_2.
    ''' </summary>
    Private Sub Detalhe_2_Text_LostFocus(sender As Object, e As RoutedEventArgs) Handles Detalhe_2_Text.LostFocus
        If Tela_Pai.Controlador.Controlador_Configuracao_Geral.EXIBIR_DETALHE2 Then
            If Not Tela_Pai.Controlador.Controlador_Configuracao.DETALHE_2_FAZER_BUSCA Then Exit Sub

            If Tela_Pai.Controlador.Existe_OS_Detalhe(S9_Classes.Classe_Saida_Tela_Ordem_Servico.Detalhes_OS.Detalhe_2, Detalhe_2_Text.Text) Then
                SetVisibilidade_Atual(B_Pesquisar_Detalhe2, Windows.Visibility.Visible)
                SetVisibilidade_Atual(Borda_Detalhe2, Windows.Visibility.Visible)
            Else
                SetVisibilidade_Atual(B_Pesquisar_Detalhe2, Windows.Visibility.Collapsed)
                SetVisibilidade_Atual(Borda_Detalhe2, Windows.Visibility.Collapsed)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Detail 3 follows the same sequence. Both switch names and the enum member must stay paired
    ''' with index 3, or another box's settings would drive this box.
    ''' </summary>
    Private Sub Detalhe_3_Text_LostFocus(sender As Object, e As RoutedEventArgs) Handles Detalhe_3_Text.LostFocus
        If Tela_Pai.Controlador.Controlador_Configuracao_Geral.EXIBIR_DETALHE3 Then
            If Not Tela_Pai.Controlador.Controlador_Configuracao.DETALHE_3_FAZER_BUSCA Then Exit Sub

            If Tela_Pai.Controlador.Existe_OS_Detalhe(S9_Classes.Classe_Saida_Tela_Ordem_Servico.Detalhes_OS.Detalhe_3, Detalhe_3_Text.Text) Then
                SetVisibilidade_Atual(B_Pesquisar_Detalhe3, Windows.Visibility.Visible)
                SetVisibilidade_Atual(Borda_Detalhe3, Windows.Visibility.Visible)
            Else
                SetVisibilidade_Atual(B_Pesquisar_Detalhe3, Windows.Visibility.Collapsed)
                SetVisibilidade_Atual(Borda_Detalhe3, Windows.Visibility.Collapsed)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Detail 4 follows the same sequence, gated by EXIBIR_DETALHE4 and DETALHE_4_FAZER_BUSCA.
    ''' </summary>
    Private Sub Detalhe_4_Text_LostFocus(sender As Object, e As RoutedEventArgs) Handles Detalhe_4_Text.LostFocus
        If Tela_Pai.Controlador.Controlador_Configuracao_Geral.EXIBIR_DETALHE4 Then
            If Not Tela_Pai.Controlador.Controlador_Configuracao.DETALHE_4_FAZER_BUSCA Then Exit Sub

            If Tela_Pai.Controlador.Existe_OS_Detalhe(S9_Classes.Classe_Saida_Tela_Ordem_Servico.Detalhes_OS.Detalhe_4, Detalhe_4_Text.Text) Then
                SetVisibilidade_Atual(B_Pesquisar_Detalhe4, Windows.Visibility.Visible)
                SetVisibilidade_Atual(Borda_Detalhe4, Windows.Visibility.Visible)
            Else
                SetVisibilidade_Atual(B_Pesquisar_Detalhe4, Windows.Visibility.Collapsed)
                SetVisibilidade_Atual(Borda_Detalhe4, Windows.Visibility.Collapsed)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Detail 5 follows the same sequence. The visibility changes apply only to
    ''' B_Pesquisar_Detalhe5 and Borda_Detalhe5.
    ''' </summary>
    Private Sub Detalhe_5_Text_LostFocus(sender As Object, e As RoutedEventArgs) Handles Detalhe_5_Text.LostFocus
        If Tela_Pai.Controlador.Controlador_Configuracao_Geral.EXIBIR_DETALHE5 Then
            If Not Tela_Pai.Controlador.Controlador_Configuracao.DETALHE_5_FAZER_BUSCA Then Exit Sub

            If Tela_Pai.Controlador.Existe_OS_Detalhe(S9_Classes.Classe_Saida_Tela_Ordem_Servico.Detalhes_OS.Detalhe_5, Detalhe_5_Text.Text) Then
                SetVisibilidade_Atual(B_Pesquisar_Detalhe5, Windows.Visibility.Visible)
                SetVisibilidade_Atual(Borda_Detalhe5, Windows.Visibility.Visible)
            Else
                SetVisibilidade_Atual(B_Pesquisar_Detalhe5, Windows.Visibility.Collapsed)
                SetVisibilidade_Atual(Borda_Detalhe5, Windows.Visibility.Collapsed)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Detail 6 follows the same sequence, with its own switches and controls indexed 6.
    ''' </summary>
    Private Sub Detalhe_6_Text_LostFocus(sender As Object, e As RoutedEventArgs) Handles Detalhe_6_Text.LostFocus
        If Tela_Pai.Controlador.Controlador_Configuracao_Geral.EXIBIR_DETALHE6 Then
            If Not Tela_Pai.Controlador.Controlador_Configuracao.DETALHE_6_FAZER_BUSCA Then Exit Sub

            If Tela_Pai.Controlador.Existe_OS_Detalhe(S9_Classes.Classe_Saida_Tela_Ordem_Servico.Detalhes_OS.Detalhe_6, Detalhe_6_Text.Text) Then
                SetVisibilidade_Atual(B_Pesquisar_Detalhe6, Windows.Visibility.Visible)
                SetVisibilidade_Atual(Borda_Detalhe6, Windows.Visibility.Visible)
            Else
                SetVisibilidade_Atual(B_Pesquisar_Detalhe6, Windows.Visibility.Collapsed)
                SetVisibilidade_Atual(Borda_Detalhe6, Windows.Visibility.Collapsed)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Detail 7 follows the same sequence, with its own switches and controls indexed 7.
    ''' </summary>
    Private Sub Detalhe_7_Text_LostFocus(sender As Object, e As RoutedEventArgs) Handles Detalhe_7_Text.LostFocus
        If Tela_Pai.Controlador.Controlador_Configuracao_Geral.EXIBIR_DETALHE7 Then
            If Not Tela_Pai.Controlador.Controlador_Configuracao.DETALHE_7_FAZER_BUSCA Then Exit Sub

            If Tela_Pai.Controlador.Existe_OS_Detalhe(S9_Classes.Classe_Saida_Tela_Ordem_Servico.Detalhes_OS.Detalhe_7, Detalhe_7_Text.Text) Then
                SetVisibilidade_Atual(B_Pesquisar_Detalhe7, Windows.Visibility.Visible)
                SetVisibilidade_Atual(Borda_Detalhe7, Windows.Visibility.Visible)
            Else
                SetVisibilidade_Atual(B_Pesquisar_Detalhe7, Windows.Visibility.Collapsed)
                SetVisibilidade_Atual(Borda_Detalhe7, Windows.Visibility.Collapsed)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Detail 8 follows the same sequence, with its own switches and controls indexed 8.
    ''' </summary>
    Private Sub Detalhe_8_Text_LostFocus(sender As Object, e As RoutedEventArgs) Handles Detalhe_8_Text.LostFocus
        If Tela_Pai.Controlador.Controlador_Configuracao_Geral.EXIBIR_DETALHE8 Then
            If Not Tela_Pai.Controlador.Controlador_Configuracao.DETALHE_8_FAZER_BUSCA Then Exit Sub

            If Tela_Pai.Controlador.Existe_OS_Detalhe(S9_Classes.Classe_Saida_Tela_Ordem_Servico.Detalhes_OS.Detalhe_8, Detalhe_8_Text.Text) Then
                SetVisibilidade_Atual(B_Pesquisar_Detalhe8, Windows.Visibility.Visible)
                SetVisibilidade_Atual(Borda_Detalhe8, Windows.Visibility.Visible)
            Else
                SetVisibilidade_Atual(B_Pesquisar_Detalhe8, Windows.Visibility.Collapsed)
                SetVisibilidade_Atual(Borda_Detalhe8, Windows.Visibility.Collapsed)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Every click builds a new import screen instead of reusing the old one. It is opened with the
    ''' Tela_OS origin, the parent's root and own screens, and the detail-1 text box passed in as
    ''' the box tied to this search.
    ''' </summary>
    Private Sub B_Pesquisar_Detalhe1_Click(sender As Object, e As RoutedEventArgs) Handles B_Pesquisar_Detalhe1.Click
        _Tela_Importa_OS = New ServiceOrderImportScreen(ServiceOrderImportScreen.Aberta_Por.Tela_OS, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Detalhe_1_Text)

        ' Only the Detalhe_1 filter is set, so the search narrows by this one detail. The filter
        ' has to be written before Pesquisar runs, or the search would use whatever the fresh
        ' filter holds by default.
        _Tela_Importa_OS.Controlador_OS.Controlador_Filtro.Detalhe_1 = Detalhe_1_Text.Text
        _Tela_Importa_OS.Pesquisar()
    End Sub

    ''' <summary>
    ''' Detail 2 mirrors the detail-1 search: a new import screen tied to Detalhe_2_Text, with only
    ''' the Detalhe_2 filter set before searching.
    ''' </summary>
    Private Sub B_Pesquisar_Detalhe2_Click(sender As Object, e As RoutedEventArgs) Handles B_Pesquisar_Detalhe2.Click
        _Tela_Importa_OS = New ServiceOrderImportScreen(ServiceOrderImportScreen.Aberta_Por.Tela_OS, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Detalhe_2_Text)

        _Tela_Importa_OS.Controlador_OS.Controlador_Filtro.Detalhe_2 = Detalhe_2_Text.Text
        _Tela_Importa_OS.Pesquisar()
    End Sub

    ''' <summary>
    ''' Detail 3 mirrors the detail-1 search, using Detalhe_3_Text and the Detalhe_3 filter.
    ''' </summary>
    Private Sub B_Pesquisar_Detalhe3_Click(sender As Object, e As RoutedEventArgs) Handles B_Pesquisar_Detalhe3.Click
        _Tela_Importa_OS = New ServiceOrderImportScreen(ServiceOrderImportScreen.Aberta_Por.Tela_OS, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Detalhe_3_Text)

        _Tela_Importa_OS.Controlador_OS.Controlador_Filtro.Detalhe_3 = Detalhe_3_Text.Text
        _Tela_Importa_OS.Pesquisar()
    End Sub

    ''' <summary>
    ''' Detail 4 mirrors the detail-1 search, using Detalhe_4_Text and the Detalhe_4 filter.
    ''' </summary>
    Private Sub B_Pesquisar_Detalhe4_Click(sender As Object, e As RoutedEventArgs) Handles B_Pesquisar_Detalhe4.Click
        _Tela_Importa_OS = New ServiceOrderImportScreen(ServiceOrderImportScreen.Aberta_Por.Tela_OS, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Detalhe_4_Text)

        _Tela_Importa_OS.Controlador_OS.Controlador_Filtro.Detalhe_4 = Detalhe_4_Text.Text
        _Tela_Importa_OS.Pesquisar()
    End Sub

    ''' <summary>
    ''' Detail 5 mirrors the detail-1 search, using Detalhe_5_Text and the Detalhe_5 filter.
    ''' </summary>
    Private Sub B_Pesquisar_Detalhe5_Click(sender As Object, e As RoutedEventArgs) Handles B_Pesquisar_Detalhe5.Click
        _Tela_Importa_OS = New ServiceOrderImportScreen(ServiceOrderImportScreen.Aberta_Por.Tela_OS, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Detalhe_5_Text)

        _Tela_Importa_OS.Controlador_OS.Controlador_Filtro.Detalhe_5 = Detalhe_5_Text.Text
        _Tela_Importa_OS.Pesquisar()
    End Sub

    ''' <summary>
    ''' Detail 6 mirrors the detail-1 search, using Detalhe_6_Text and the Detalhe_6 filter.
    ''' </summary>
    Private Sub B_Pesquisar_Detalhe6_Click(sender As Object, e As RoutedEventArgs) Handles B_Pesquisar_Detalhe6.Click
        _Tela_Importa_OS = New ServiceOrderImportScreen(ServiceOrderImportScreen.Aberta_Por.Tela_OS, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Detalhe_6_Text)

        _Tela_Importa_OS.Controlador_OS.Controlador_Filtro.Detalhe_6 = Detalhe_6_Text.Text
        _Tela_Importa_OS.Pesquisar()
    End Sub

    ''' <summary>
    ''' Detail 7 mirrors the detail-1 search, using Detalhe_7_Text and the Detalhe_7 filter.
    ''' </summary>
    Private Sub B_Pesquisar_Detalhe7_Click(sender As Object, e As RoutedEventArgs) Handles B_Pesquisar_Detalhe7.Click
        _Tela_Importa_OS = New ServiceOrderImportScreen(ServiceOrderImportScreen.Aberta_Por.Tela_OS, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Detalhe_7_Text)

        _Tela_Importa_OS.Controlador_OS.Controlador_Filtro.Detalhe_7 = Detalhe_7_Text.Text
        _Tela_Importa_OS.Pesquisar()
    End Sub

    ''' <summary>
    ''' Detail 8 mirrors the detail-1 search, using Detalhe_8_Text and the Detalhe_8 filter.
    ''' </summary>
    Private Sub B_Pesquisar_Detalhe8_Click(sender As Object, e As RoutedEventArgs) Handles B_Pesquisar_Detalhe8.Click
        _Tela_Importa_OS = New ServiceOrderImportScreen(ServiceOrderImportScreen.Aberta_Por.Tela_OS, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Detalhe_8_Text)

        _Tela_Importa_OS.Controlador_OS.Controlador_Filtro.Detalhe_8 = Detalhe_8_Text.Text
        _Tela_Importa_OS.Pesquisar()
    End Sub

    ''' <summary>
    ''' All eight details are copied no matter which search button opened the import screen. Any
    ''' value the line already held is overwritten with the selected order's value, including a
    ''' blank one. The copy targets the controller's Linha, not the text boxes, so any change on
    ''' screen depends on how those boxes are bound to that line.
    ''' </summary>
    Private Sub _Tela_Importa_OS_Copiar_Detalhes_OS(args As Copiar_Detalhes_OS_EventArgs) Handles _Tela_Importa_OS.Copiar_Detalhes_OS
        Tela_Pai.Controlador.Controlador_Movimento_Ordem_Servico.Linha.Detalhe_1 = args.OS_Selecionada.Detalhe_1
        Tela_Pai.Controlador.Controlador_Movimento_Ordem_Servico.Linha.Detalhe_2 = args.OS_Selecionada.Detalhe_2
        Tela_Pai.Controlador.Controlador_Movimento_Ordem_Servico.Linha.Detalhe_3 = args.OS_Selecionada.Detalhe_3
        Tela_Pai.Controlador.Controlador_Movimento_Ordem_Servico.Linha.Detalhe_4 = args.OS_Selecionada.Detalhe_4
        Tela_Pai.Controlador.Controlador_Movimento_Ordem_Servico.Linha.Detalhe_5 = args.OS_Selecionada.Detalhe_5
        Tela_Pai.Controlador.Controlador_Movimento_Ordem_Servico.Linha.Detalhe_6 = args.OS_Selecionada.Detalhe_6
        Tela_Pai.Controlador.Controlador_Movimento_Ordem_Servico.Linha.Detalhe_7 = args.OS_Selecionada.Detalhe_7
        Tela_Pai.Controlador.Controlador_Movimento_Ordem_Servico.Linha.Detalhe_8 = args.OS_Selecionada.Detalhe_8
    End Sub
End Class
