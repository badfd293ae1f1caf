' Handles the magnifier-button clicks of six lookup fields on the promotion screen: class,
' subclass, group, family, manufacturer and NCM. Each handler finds the hosting
' Tela_ProdServ_Lancar_Promocao through the visual tree. It then calls the matching Selecionar on
' that screen's Controlador, passing the field itself as the target and its current text as the
' starting search. The handlers rely on this control sitting inside that screen when a click
' arrives.
Imports JaltaRio_Funcoes

Public Class UC_Promo_Selecoes

    ''' <summary>
    ''' The parent is found again on every read rather than cached, so each handler walks the visual
    ''' tree several times per click.
    ''' </summary>
    Private ReadOnly Property Tela_Pai As Tela_ProdServ_Lancar_Promocao
        Get
            Return Arvore_Visual.Localiza_Visual_Parent(Of Tela_ProdServ_Lancar_Promocao)(Me, Nothing)
        End Get
    End Property

    Private Sub Classe_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Classe.Clicou_Lupa

        ' The field's text seeds the search, and the filter keeps only records whose Codigo is
        ' above zero. For example, a record with Codigo 0 is left out and one with Codigo 5 is
        ' listed.
        Tela_Pai.Controlador.Detalhe_Classe.Selecionar(Tela_Pai.Tela_Raiz,
                                                       Tela_Pai.Tela_em_Si,
                                                       "Classes - Busca",
                                                       Classe,
                                                       Nothing, Classe.Text, Nothing, Function(O) O.Codigo > 0, Nothing, "", Nothing, Nothing,
                                                       Nothing, Nothing, False, False, Nothing, Nothing, 0, True, True, True, "")


    End Sub

    Private Sub Subclasse_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Subclasse.Clicou_Lupa

        ' Same call shape as the class lookup, aimed at the subclass detail and field.
        Tela_Pai.Controlador.Detalhe_Subclasse.Selecionar(Tela_Pai.Tela_Raiz,
                                                          Tela_Pai.Tela_em_Si,
                                                          "Subclasses - Busca",
                                                          Subclasse,
                                                          Nothing, Subclasse.Text, Nothing, Function(O) O.Codigo > 0, Nothing, "", Nothing, Nothing,
                                                          Nothing, Nothing, False, False, Nothing, Nothing, 0, True, True, True, "")

    End Sub

    Private Sub Grupo_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Grupo_Busca.Clicou_Lupa

        ' Uses Grupo_Busca, not a field named Grupo, as both the event source and the target.
        Tela_Pai.Controlador.Detalhe_Grupo.Selecionar(Tela_Pai.Tela_Raiz,
                                                      Tela_Pai.Tela_em_Si,
                                                      "Grupos - Busca",
                                                      Grupo_Busca,
                                                      Nothing, Grupo_Busca.Text, Nothing, Function(O) O.Codigo > 0, Nothing, "", Nothing, Nothing,
                                                      Nothing, Nothing, False, False, Nothing, Nothing, 0, True, True, True, "")

    End Sub

    Private Sub Familia_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Familia.Clicou_Lupa

        ' Same arguments as the other non-NCM lookups, only the detail, title and field change.
        Tela_Pai.Controlador.Detalhe_Familia.Selecionar(Tela_Pai.Tela_Raiz,
                                                        Tela_Pai.Tela_em_Si,
                                                        "Famílias - Busca",
                                                        Familia,
                                                        Nothing, Familia.Text, Nothing, Function(O) O.Codigo > 0, Nothing, "", Nothing, Nothing,
                                                        Nothing, Nothing, False, False, Nothing, Nothing, 0, True, True, True, "")

    End Sub

    Private Sub Fabricante_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Fabricante.Clicou_Lupa

        ' Manufacturer lookup follows the class pattern unchanged.
        Tela_Pai.Controlador.Detalhe_Fabricante.Selecionar(Tela_Pai.Tela_Raiz,
                                                           Tela_Pai.Tela_em_Si,
                                                           "Fabricantes - Busca",
                                                           Fabricante,
                                                           Nothing, Fabricante.Text, Nothing, Function(O) O.Codigo > 0, Nothing, "", Nothing, Nothing,
                                                           Nothing, Nothing, False, False, Nothing, Nothing, 0, True, True, True, "")

    End Sub

    Private Sub NCM_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles NCM.Clicou_Lupa

        ' Differs from the other lookups in three ways: Codigo goes through CDbl before the
        ' positive check, and the columns Codigo, Nome and Ordem are passed. Two headers are given
        ' with widths 100 and 450, and the sixteenth argument is True where the others pass False.
        Tela_Pai.Controlador.Detalhe_NCM.Selecionar(Tela_Pai.Tela_Raiz,
                                                    Tela_Pai.Tela_em_Si,
                                                    "NCM - Busca",
                                                    NCM,
                                                    Nothing, NCM.Text, Nothing, Function(O) CDbl(O.Codigo) > 0, {"Codigo", "Nome", "Ordem"}, "", {"Código", "Nome"}, {100, 450},
                                                    Nothing, Nothing, False, True, Nothing, Nothing, 0, True, True, True, "")

    End Sub

End Class
