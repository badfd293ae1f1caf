' User control holding the tax fields of a Tela_Rel_Prod_Serv screen, where each lookup button
' opens a search through that screen's Controlador and returns the choice to the clicked text box.
' The parent screen is found by walking up the visual tree on first use and then kept, so every
' handler needs the control to sit inside that screen. On its first load the control also resets
' Origem_Mercadoria on the same controller.
Imports System.Windows
Imports S9_Utilitarios_Dados
Imports JaltaRio_Funcoes

Imports S9_Classe_Dados

Public Class UC_Rel_Prod_Serv_Impostos

    ''' <summary>
    ''' Parent screen, either set from outside or found lazily by the Tela_Pai getter.
    ''' </summary>
    Private _Tela_Pai As Tela_Rel_Prod_Serv
    Public Property Tela_Pai() As Tela_Rel_Prod_Serv
        Get

            ' The search result is stored even when it is Nothing, so an unsuccessful search is
            ' simply repeated on the next read.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Prod_Serv)(Me, Nothing)

            End If

            Return _Tela_Pai

        End Get
        Set(ByVal value As Tela_Rel_Prod_Serv)
            ' Assigning the parent directly skips the visual-tree search entirely.
            _Tela_Pai = value
        End Set
    End Property
    Private Sub JaltaRioTextBox2_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Classe_Imposto_Entrada.Clicou_Lupa
        ' The current box text goes in as the starting search term, and the filter keeps only
        ' active entry classes ("E") with a positive Ordem.
        Tela_Pai.Controlador.Detalhe_Imposto_Entrada.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                                                                "Classes de Impostos de Entrada - Busca",
                                                                Me.Text_Classe_Imposto_Entrada,
                                                                Nothing,
                                                                Me.Text_Classe_Imposto_Entrada.Text,
                                                                Function(A) A.Tipo_Operacao = "E" And A.Inativo = False And A.Ordem > 0,
                                                                Nothing,
                                                                New String() {"Nome", "Codigo", "Ordem", "Tipo_Operacao"})


    End Sub

    Private Sub JaltaRioTextBox3_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Classe_Imposto_Saida.Clicou_Lupa
        ' Same search as the entry box, but the filter keeps only active exit classes ("S") with a
        ' positive Ordem.
        Tela_Pai.Controlador.Detalhe_Imposto_Saida.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                                                                "Classes de Impostos de Saída - Busca",
                                                                Me.Text_Classe_Imposto_Saida,
                                                                Nothing,
                                                                Me.Text_Classe_Imposto_Saida.Text,
                                                                Function(A) A.Tipo_Operacao = "S" And A.Inativo = False And A.Ordem > 0,
                                                                Nothing,
                                                                New String() {"Nome", "Codigo", "Ordem", "Tipo_Operacao"})

    End Sub


    Private Sub JaltaRioTextBox4_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Mensagem_Nota.Clicou_Lupa
        ' The filter checks only Ordem > 0, with no type or active test, unlike the two tax-class
        ' lookups.
        Tela_Pai.Controlador.Detalhe_Mensagem_Nota.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                                                                "Mensagens para Nota - Busca",
                                                                Me.Text_Mensagem_Nota,
                                                                Nothing,
                                                                Me.Text_Mensagem_Nota.Text,
                                                                Function(F) F.Ordem > 0)

    End Sub


    Private Sub JaltaRioTextBox8_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_NCM.Clicou_Lupa

        ' No filter is given here, so the NCM search starts from the typed text alone.
        Tela_Pai.Controlador.Detalhe_NCM.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                                                    "NCM - Busca",
                                                    Me.Text_NCM,
                                                    Nothing,
                                                    Me.Text_NCM.Text,
                                                    Nothing,
                                                    Nothing,
                                                    Nothing,
                                                    "",
                                                    Nothing,
                                                    Nothing,
                                                    Nothing,
                                                    Nothing,
                                                    False,
                                                    False,
                                                    Nothing,
                                                    Nothing,
                                                    0,
                                                    True,
                                                    True,
                                                    True,
                                                    "")

    End Sub

    Private Sub UC_Rel_Prod_Serv_Impostos_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' A Static local in an instance method is kept per instance in VB, so the flag survives
        ' later Loaded events, which WPF raises again whenever the control is re-added to a loaded
        ' tree.
        Static Ja_Carregado As Boolean

        If Ja_Carregado Then Exit Sub

        Ja_Carregado = True

        ' This runs only on the first load of each instance, so a value chosen afterwards is not
        ' reset by a later reload.
        Tela_Pai.Controlador.Origem_Mercadoria = -1


    End Sub


End Class
