' Drives a panel that shows or hides the PIS and COFINS value grids according to the CST picked in
' ComboBox_CST_PIS, and copies that CST to every item of the note selected in the parent screen. A
' selection change passes the chosen data source's screen configuration to four Prepara_ calls.
' Each call sets one inner grid, and three of them also set the shared outer grid. The parent
' screen is found lazily through the visual tree and then cached.
Option Explicit On
Option Strict On

Public Class UC_Movimento_Verificar_Impostos_XML_PIS_COFINS
    Inherits Windows.Controls.UserControl

#Region "Tela Pai"

    ''' <summary>
    ''' Cached parent screen, filled on the first read of Tela_Pai or by the setter.
    ''' </summary>
    Private _Tela_Pai As VerificarImpostosXml
    Public Property Tela_Pai As VerificarImpostosXml

        Get

            ' The visual tree is searched only while nothing is cached, so a lookup that returns
            ' Nothing is retried on every read until a parent is found or set.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of VerificarImpostosXml)(Me, Nothing)
            End If

            Return _Tela_Pai
        End Get

        Set(value As VerificarImpostosXml)
            _Tela_Pai = value
        End Set
    End Property

#End Region

    Private Sub ComboBox_CST_PIS_SelectionChanged(sender As Object, e As Windows.Controls.SelectionChangedEventArgs) Handles ComboBox_CST_PIS.SelectionChanged

        ' With no selection, all four inner grids are collapsed first. The call below with a
        ' CST_Nulo source then applies that source's configuration, which can show them again.
        If ComboBox_CST_PIS.SelectedItem Is Nothing Then

            Grid_PIS_Normal.Visibility = Windows.Visibility.Collapsed
            Grid_PIS_Substituicao.Visibility = Windows.Visibility.Collapsed
            Grid_COFINS_Normal.Visibility = Windows.Visibility.Collapsed
            Grid_COFINS_Substituicao.Visibility = Windows.Visibility.Collapsed

        End If

        If ComboBox_CST_PIS.SelectedItem IsNot Nothing Then
            Prepara_Interface(CType(ComboBox_CST_PIS.SelectedItem, S9_Classes.Fonte_Dados_PIS_COFINS).Configuracao)
        Else
            Prepara_Interface(New S9_Classes.Fonte_Dados_PIS_COFINS(New S9_Classes.PIS_COFINS_CST.CST_Nulo).Configuracao)
        End If

    End Sub

    ''' <summary>
    ''' Three of these four calls set Grid_Valores_PIS_COFINS. Afterwards the outer values grid is
    ''' shown when either the Normal or the Substituicao setting is enabled.
    ''' </summary>
    Private Sub Prepara_Interface(Opcoes As S9_Classes.Configuracoes_Tela_PIS_COFINS)

        ' Order matters for Grid_Valores_PIS_COFINS because each of the first three calls
        ' overwrites it. For example, with Normal hidden and Substituicao shown, it is Collapsed
        ' after Prepara_COFINS_Normal until the check below sets it Visible.
        Prepara_PIS_Normal(Opcoes.Configuracao_Normal)
        Prepara_PIS_Substituicao(Opcoes.Configuracao_Substituicao)

        Prepara_COFINS_Normal(Opcoes.Configuracao_Normal)
        Prepara_COFINS_Substituicao(Opcoes.Configuracao_Substituicao)
        If Opcoes.Configuracao_Normal.Exibir_PIS_COFINS OrElse Opcoes.Configuracao_Substituicao.Exibir_PIS_COFINS Then JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Grid_Valores_PIS_COFINS, Windows.Visibility.Visible)

    End Sub

    ''' <summary>
    ''' Shows or collapses the PIS normal grid together with the outer grid, based only on the
    ''' normal configuration's Exibir_PIS_COFINS.
    ''' </summary>
    Private Sub Prepara_PIS_Normal(Configuracao_Normal As S9_Classes.Configuracao_PIS_COFINS)

        If Configuracao_Normal.Exibir_PIS_COFINS Then
            JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Grid_Valores_PIS_COFINS, Windows.Visibility.Visible)
            JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Grid_PIS_Normal, Windows.Visibility.Visible)
        Else
            JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Grid_Valores_PIS_COFINS, Windows.Visibility.Collapsed)
            JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Grid_PIS_Normal, Windows.Visibility.Collapsed)
        End If

    End Sub

    Private Sub Prepara_PIS_Substituicao(Configuracao_Substituicao As S9_Classes.Configuracao_PIS_COFINS)

        If Configuracao_Substituicao.Exibir_PIS_COFINS Then
            JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Grid_Valores_PIS_COFINS, Windows.Visibility.Visible)
            JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Grid_PIS_Substituicao, Windows.Visibility.Visible)
        Else
            JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Grid_Valores_PIS_COFINS, Windows.Visibility.Collapsed)
            JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Grid_PIS_Substituicao, Windows.Visibility.Collapsed)
        End If

    End Sub

    Private Sub Prepara_COFINS_Normal(Configuracao_Normal As S9_Classes.Configuracao_PIS_COFINS)

        If Configuracao_Normal.Exibir_PIS_COFINS Then
            JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Grid_Valores_PIS_COFINS, Windows.Visibility.Visible)
            JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Grid_COFINS_Normal, Windows.Visibility.Visible)
        Else
            JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Grid_Valores_PIS_COFINS, Windows.Visibility.Collapsed)
            JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Grid_COFINS_Normal, Windows.Visibility.Collapsed)
        End If

    End Sub

    ''' <summary>
    ''' Changes only its own grid, leaving the outer grid as the earlier calls left it.
    ''' </summary>
    Private Sub Prepara_COFINS_Substituicao(Configuracao_Substituicao As S9_Classes.Configuracao_PIS_COFINS)

        If Configuracao_Substituicao.Exibir_PIS_COFINS Then
            JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Grid_COFINS_Substituicao, Windows.Visibility.Visible)
        Else
            JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Grid_COFINS_Substituicao, Windows.Visibility.Collapsed)
        End If

    End Sub

    Private Async Sub Copiar_CST_Para_Todos_Click(sender As Object, e As Windows.RoutedEventArgs) Handles Copiar_CST_Para_Todos.Click

        ' TryCast yields Nothing when nothing is selected or the item is another type, and then no
        ' item is changed.
        Dim Swap_CST_PIS = TryCast(ComboBox_CST_PIS.SelectedItem, S9_Classes.Fonte_Dados_PIS_COFINS)

        If Swap_CST_PIS IsNot Nothing Then

            With Tela_Pai

                ' Writes the same CST to every partida of one collection; an empty collection is
                ' left untouched.
                Dim Muda_Para_Partidas = Sub(Partidas As ICollection(Of S9_Classes.ES_Partidas))

                                             For Each p In Partidas
                                                 ' This stores the selected CST (the item keeps one code for PIS and COFINS).
                                                 p.Dados_PIS_COFINS.CST_PIS = Swap_CST_PIS.CST
                                             Next

                                         End Sub

                ' Every entry of the note selected in the parent screen gets the CST in its
                ' product, ICMS ST and IPI partidas, in three passes per entry.
                For Each ent In .ES_Tabela_Nota_Selecionada.Entradas

                    Muda_Para_Partidas(ent.Partidas_Produto)
                    Muda_Para_Partidas(ent.Partidas_ICMS_ST)
                    Muda_Para_Partidas(ent.Partidas_IPI)

                Next

            End With

        End If

    End Sub

End Class
