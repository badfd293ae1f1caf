' Filter panel for the commission report, where the user picks class, subclass, family, group and
' up to three extra search fields through lookup dialogs. Each lookup is reached through the
' enclosing CommissionReportScreen, found by walking up the visual tree, and uses that screen's
' controller and host screens. The handlers form a fixed chain, Classe, SubClasse, Familia, Grupo,
' then Pesquisa 1 to 3, and each one passes the next box in that chain to Selecionar. On load, the
' extra search fields switched off in the product configuration are hidden.
Option Strict Off
Option Explicit On
Imports S9_Classe_Dados
Imports S9_Ambiente
Imports S9_Funcoes
Imports System.Data.Linq
Imports JaltaRio_Classe_Dados
Imports S9_Utilitarios_Dados

Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports System.Linq.Expressions
Imports System.Windows

Partial Public Class CommissionSelectionScreen


    ''' <summary>
    ''' Cache for the parent screen; it stays Nothing until Tela_Pai is first read.
    ''' </summary>
    Private _Tela_Pai As CommissionReportScreen

    Public ReadOnly Property Tela_Pai As CommissionReportScreen
        Get
            ' The lookup runs only while the cache is empty, so a search that finds no parent is
            ' repeated on the next read, and a found parent is reused for the life of this
            ' control.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of CommissionReportScreen)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
    End Property

    ''' <summary>
    ''' Opens the class lookup seeded with the typed text and passes a predicate that accepts only
    ''' rows where Inativo is False and Ordem is greater than zero. Every handler here reads
    ''' Tela_Pai without a null check, so it relies on this control already sitting inside a
    ''' CommissionReportScreen.
    ''' </summary>
    Private Sub JaltaRioTextBox1_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Classe.Clicou_Lupa

        Tela_Pai.Controlador.Detalhe_Classe.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Classes - Busca",
                                    Text_SubClasse, , Text_Classe.Text, Function(A) A.Inativo = False AndAlso A.Ordem > 0,
                                    , , , , , New Thickness(200, 70, 200, 70), Text_Classe)
    End Sub

    ''' <summary>
    ''' Same pattern as the class lookup, one step further down the chain: subclass lookup, with
    ''' Text_Familia passed as the following box.
    ''' </summary>
    Private Sub JaltaRioTextBox2_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_SubClasse.Clicou_Lupa

        Tela_Pai.Controlador.Detalhe_SubClasse.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Subclasses - Busca",
                                    Text_Familia, , Text_SubClasse.Text, Function(A) A.Inativo = False AndAlso A.Ordem > 0,
                                    , , , , , New Thickness(200, 70, 200, 70), Text_SubClasse)
    End Sub

    Private Sub JaltaRioTextBox4_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Familia.Clicou_Lupa

        Tela_Pai.Controlador.Detalhe_Familia.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Famílias - Busca",
                                    Text_Grupo, , Text_Familia.Text, Function(A) A.Inativo = False AndAlso A.Ordem > 0,
                                    , , , , , New Thickness(200, 70, 200, 70), Text_Familia)
    End Sub

    ''' <summary>
    ''' Group lookup; the box after Grupo in the chain is the first extra search field,
    ''' Descricao_Pesquisa1.
    ''' </summary>
    Private Sub JaltaRioTextBox3_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Grupo.Clicou_Lupa

        Tela_Pai.Controlador.Detalhe_Grupos.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Grupos - Busca",
                                    Descricao_Pesquisa1, , Text_Grupo.Text, Function(A) A.Inativo = False AndAlso A.Ordem > 0,
                                    , , , , , New Thickness(200, 70, 200, 70), Text_Grupo)
    End Sub

    Private Sub JaltaRioTextBox7_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Descricao_Pesquisa1.Clicou_Lupa

        ' The dialog title is built from the controller's Pesquisa1 label plus " - Busca". Unlike
        ' the class to group lookups, the margin slot is left empty, so Selecionar's default
        ' applies.
        Tela_Pai.Controlador.Detalhe_Pesquisa_1.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Tela_Pai.Controlador.Pesquisa1 & " - Busca",
                                                           Descricao_Pesquisa2, ,
                                                           Descricao_Pesquisa1.Text,
                                                           Function(A) A.Inativo = False AndAlso A.Ordem > 0,
                                                           , , , , , , Descricao_Pesquisa1)
    End Sub

    Private Sub JaltaRioTextBox8_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Descricao_Pesquisa2.Clicou_Lupa

        Tela_Pai.Controlador.Detalhe_Pesquisa_2.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Tela_Pai.Controlador.Pesquisa2 & " - Busca",
                                                           Descricao_Pesquisa3, ,
                                                           Descricao_Pesquisa2.Text,
                                                           Function(A) A.Inativo = False AndAlso A.Ordem > 0,
                                                           , , , , , , Descricao_Pesquisa2)
    End Sub

    Private Sub JaltaRioTextBox9_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Descricao_Pesquisa3.Clicou_Lupa

        Tela_Pai.Controlador.Detalhe_Pesquisa_3.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Tela_Pai.Controlador.Pesquisa3 & " - Busca",
                                                           Descricao_Pesquisa3, ,
                                                           Descricao_Pesquisa3.Text,
                                                           Function(A) A.Inativo = False AndAlso A.Ordem > 0,
                                                           , , , , , , Descricao_Pesquisa3)
    End Sub

    ''' <summary>
    ''' Hides disabled search fields once the control is loaded. Each field has three controls
    ''' (Text_PesquisaN, Descricao_PesquisaN, Detalhe_PesquisaN), and all three are collapsed
    ''' together.
    ''' </summary>
    Private Sub UC_Rel_Comissoes_Selecoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        If Not Ambiente.Configuracao_Produto.USAR_PESQUISA1 Then
            Text_Pesquisa1.Visibility = Windows.Visibility.Collapsed
            Descricao_Pesquisa1.Visibility = Windows.Visibility.Collapsed
            Detalhe_Pesquisa1.Visibility = Windows.Visibility.Collapsed
        End If

        If Not Ambiente.Configuracao_Produto.USAR_PESQUISA2 Then
            Text_Pesquisa2.Visibility = Windows.Visibility.Collapsed
            Descricao_Pesquisa2.Visibility = Windows.Visibility.Collapsed
            Detalhe_Pesquisa2.Visibility = Windows.Visibility.Collapsed
        End If

        If Not Ambiente.Configuracao_Produto.USAR_PESQUISA3 Then
            Text_Pesquisa3.Visibility = Windows.Visibility.Collapsed
            Descricao_Pesquisa3.Visibility = Windows.Visibility.Collapsed
            Detalhe_Pesquisa3.Visibility = Windows.Visibility.Collapsed
        End If

        ' The surrounding group box is collapsed only when all three flags are off. For example,
        ' with only USAR_PESQUISA2 on, the group stays visible and shows just the second field's
        ' row. Non-short-circuit And is harmless here because the operands are plain flag reads.
        If Not Ambiente.Configuracao_Produto.USAR_PESQUISA1 And Not Ambiente.Configuracao_Produto.USAR_PESQUISA2 And Not Ambiente.Configuracao_Produto.USAR_PESQUISA3 Then
            Grupo_Pesquisas.Visibility = Windows.Visibility.Collapsed
        End If

    End Sub

End Class
