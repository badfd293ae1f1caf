' Holds the filter fields of a stock report screen and connects them to that screen's controller.
' Clicking the magnifier on a filter text box opens a titled search through the matching
' controller detail, passing the box itself and its current text. On load, the control hides the
' optional search slots that the product configuration turns off. Every handler reaches the
' controller through Tela_Pai, so the control must sit inside a Tela_Rel_Estoque.
Imports S9_Ambiente
Imports S9_Ambiente.Ambiente
Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports S9_Classe_Dados.Classes_Dados
Imports S9_Funcoes.Funcoes_Forms
Imports JaltaRio_Funcoes.Arvore_Visual
Imports S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos
Imports System.Windows
Imports System.Windows.Controls

Public Class UC_Rel_Estoque_Selecoes

    'Ao criar variáveis neste local elas podem ser utilizadas em todo o UserControl

    'Para acessar  referencia da tela pai, clique em Ir Para Definição, no menu acima,
    'Este recurso requer que o objeto pai esteja devidadmente nomeado, caso encontre error verifique a nomeação do obj pai

    Private _Tela_Pai As Tela_Rel_Estoque
    ''' <summary>
    ''' The first read walks up the visual tree to find the enclosing Tela_Rel_Estoque and caches
    ''' it. If none is found, the property returns Nothing, and the next read searches again.
    ''' </summary>
    Public Property Tela_Pai As Tela_Rel_Estoque
        Get
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Localiza_Visual_Parent(Of Tela_Rel_Estoque)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
        Set(value As Tela_Rel_Estoque)
            _Tela_Pai = value
        End Set
    End Property

#Region "Métodos Exclusivos do usuário "

    ''' <summary>
    ''' Each lookup handler passes the same arguments to Selecionar: the parent's Tela_Raiz and
    ''' Tela_Em_Si, a window title, the text box, Nothing, and the box's text as the starting term.
    ''' If Tela_Pai is Nothing, the member access throws a NullReferenceException.
    ''' </summary>
    Private Sub Text_Classe_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Classe.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Classe.Selecionar(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, _
                                                       "Classes - Busca", Text_Classe, Nothing, Text_Classe.Text)
    End Sub

    Private Sub Text_Fabricante_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Fabricante.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Fabricante.Selecionar(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, _
                                                           "Fabricantes - Busca", Text_Fabricante, Nothing, Text_Fabricante.Text)
    End Sub

    Private Sub Text_Familia_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Familia.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Familia.Selecionar(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, _
                                                        "Famílias - Busca", Text_Familia, Nothing, Text_Familia.Text)
    End Sub

    Private Sub Text_Grupo_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Grupo.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Grupo.Selecionar(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, _
                                                       "Grupos - Busca", Text_Grupo, Nothing, Text_Grupo.Text)
    End Sub

    Private Sub Text_Pesquisa1_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Pesquisa1.Clicou_Lupa
        ' The title for the optional search slots is built from the controller's Pesquisa1 name
        ' plus " - Busca". For example, "Cor" gives "Cor - Busca". Slots 2 and 3 follow the same
        ' pattern.
        Tela_Pai.Controlador.Detalhe_Pesquisa1.Selecionar(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, Tela_Pai.Controlador.Pesquisa1 & " - Busca", Text_Pesquisa1, Nothing, Text_Pesquisa1.Text)
    End Sub

    Private Sub Text_Pesquisa2_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Pesquisa2.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Pesquisa2.Selecionar(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, Tela_Pai.Controlador.Pesquisa2 & " - Busca", Text_Pesquisa2, Nothing, Text_Pesquisa2.Text)
    End Sub

    Private Sub Text_Pesquisa3_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Pesquisa3.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Pesquisa3.Selecionar(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, Tela_Pai.Controlador.Pesquisa3 & " - Busca", Text_Pesquisa3, Nothing, Text_Pesquisa3.Text)
    End Sub

    Private Sub Text_SubClasse_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_SubClasse.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_SubClasse.Selecionar(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, _
                                                      "Subclasses - Busca", Text_SubClasse, Nothing, Text_SubClasse.Text)
    End Sub

    ''' <summary>
    ''' Each optional slot is hidden as a set of three controls: its text box, description and
    ''' detail. Collapsed is used rather than Hidden, so the hidden controls take up no layout
    ''' space.
    ''' </summary>
    Private Sub UC_Rel_Estoque_Selecoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        If Not Configuracao_Produto.USAR_PESQUISA1 Then
            Text_Pesquisa1.Visibility = Windows.Visibility.Collapsed
            Descricao_Pesquisa1.Visibility = Windows.Visibility.Collapsed
            Detalhe_Pesquisa1.Visibility = Windows.Visibility.Collapsed
        End If

        If Not Configuracao_Produto.USAR_PESQUISA2 Then
            Text_Pesquisa2.Visibility = Windows.Visibility.Collapsed
            Descricao_Pesquisa2.Visibility = Windows.Visibility.Collapsed
            Detalhe_Pesquisa2.Visibility = Windows.Visibility.Collapsed
        End If

        If Not Configuracao_Produto.USAR_PESQUISA3 Then
            Text_Pesquisa3.Visibility = Windows.Visibility.Collapsed
            Descricao_Pesquisa3.Visibility = Windows.Visibility.Collapsed
            Detalhe_Pesquisa3.Visibility = Windows.Visibility.Collapsed
        End If

        ' The surrounding group is collapsed only when all three flags are false. For example, if
        ' only USAR_PESQUISA2 is true, the group stays visible and shows slot 2 alone. The
        ' non-short-circuit And gives the same result here because all the operands are plain
        ' booleans.
        If Not Configuracao_Produto.USAR_PESQUISA1 And Not Configuracao_Produto.USAR_PESQUISA2 And Not Configuracao_Produto.USAR_PESQUISA3 Then
            Grupo_Pesquisas.Visibility = Windows.Visibility.Collapsed
        End If

    End Sub


#End Region

End Class
