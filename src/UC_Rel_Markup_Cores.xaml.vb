' Code-behind for a control that edits five numbered line colours and four text fields, using
' settings held by the parent Tela_Rel_Markup's controller. Each Selecionar button opens a colour
' picker. The picker gets the slot number and that slot's current colour. When the picker closes,
' focus moves to chk_Cores and the colour configuration is saved. Each Text field copies its value
' to the matching Recebe_ field when it loses focus. Atualiza_Campos runs all four copies on
' demand.
Imports S9_Classe_Dados
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Funcoes
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Classes
Imports S9_Sync_Classes
Imports JaltaRioControls.Componentes

Partial Public Class UC_Rel_Markup_Cores

    ''' <summary>
    ''' WithEvents ties the Fechou_tela handler to whichever picker this field holds. Each click
    ''' handler replaces the field, so the save runs only for the picker opened most recently.
    ''' </summary>
    Dim WithEvents _UC_Seleciona_Cor As UC_Selecao_Cores_Markup


    Dim _Tela_Pai As Tela_Rel_Markup
    ''' <summary>
    ''' The found screen is cached. If the visual-tree search returns Nothing, the next access
    ''' searches again. Every caller dereferences the result without a check, so the control must
    ''' already sit inside a Tela_Rel_Markup when a button is clicked.
    ''' </summary>
    Property Tela_Pai() As Tela_Rel_Markup
        Get
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Markup)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
        Set(value As Tela_Rel_Markup)
            _Tela_Pai = value
        End Set
    End Property

    Private Sub Selecionar1_Click(sender As Object, e As RoutedEventArgs) Handles Selecionar1.Click
        ' The slot number and the COR_LINHA field must agree. Here 1 pairs with COR_LINHA1, and
        ' the four handlers below repeat this for 2 to 5.
        _UC_Seleciona_Cor = New UC_Selecao_Cores_Markup(Tela_Pai, 1, Tela_Pai.Controlador.Controlador_Classe_Markup_Relatorio_Cores_Configuracao.COR_LINHA1)
        Exibir_Tela(_UC_Seleciona_Cor, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, True, Nothing)


    End Sub

    Private Sub Selecionar2_Click(sender As Object, e As RoutedEventArgs) Handles Selecionar2.Click
        _UC_Seleciona_Cor = New UC_Selecao_Cores_Markup(Tela_Pai, 2, Tela_Pai.Controlador.Controlador_Classe_Markup_Relatorio_Cores_Configuracao.COR_LINHA2)
        Exibir_Tela(_UC_Seleciona_Cor, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    Private Sub Selecionar3_Click(sender As Object, e As RoutedEventArgs) Handles Selecionar3.Click
        _UC_Seleciona_Cor = New UC_Selecao_Cores_Markup(Tela_Pai, 3, Tela_Pai.Controlador.Controlador_Classe_Markup_Relatorio_Cores_Configuracao.COR_LINHA3)
        Exibir_Tela(_UC_Seleciona_Cor, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    Private Sub Selecionar4_Click(sender As Object, e As RoutedEventArgs) Handles Selecionar4.Click
        _UC_Seleciona_Cor = New UC_Selecao_Cores_Markup(Tela_Pai, 4, Tela_Pai.Controlador.Controlador_Classe_Markup_Relatorio_Cores_Configuracao.COR_LINHA4)
        Exibir_Tela(_UC_Seleciona_Cor, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, True, Nothing)

    End Sub
    Private Sub Selecionar5_Click(sender As Object, e As RoutedEventArgs) Handles Selecionar5.Click
        _UC_Seleciona_Cor = New UC_Selecao_Cores_Markup(Tela_Pai, 5, Tela_Pai.Controlador.Controlador_Classe_Markup_Relatorio_Cores_Configuracao.COR_LINHA5)
        Exibir_Tela(_UC_Seleciona_Cor, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    Private Sub Text1_LostFocus() Handles Text1.LostFocus

        Recebe_Text1.Valor = Text1.Valor
    End Sub

    Private Sub Text2_LostFocus() Handles Text2.LostFocus

        Recebe_Text2.Valor = Text2.Valor
    End Sub

    Private Sub Text3_LostFocus() Handles Text3.LostFocus

        Recebe_Text3.Valor = Text3.Valor
    End Sub

    Private Sub Text4_LostFocus() Handles Text4.LostFocus

        Recebe_Text4.Valor = Text4.Valor
    End Sub

    ''' <summary>
    ''' The LostFocus handlers are called directly, so values still in a focused text box reach
    ''' their Recebe_ fields without waiting for a focus change.
    ''' </summary>
    Public Sub Atualiza_Campos()
        Text1_LostFocus()
        Text2_LostFocus()
        Text3_LostFocus()
        Text4_LostFocus()
    End Sub

    ''' <summary>
    ''' Focus moves before the save.
    ''' </summary>
    Private Sub _UC_Seleciona_Cor_Fechou_tela() Handles _UC_Seleciona_Cor.Fechou_tela

        chk_Cores.Focus()
        Tela_Pai.Controlador.Controlador_Classe_Markup_Relatorio_Cores_Configuracao.Salvar_Configuracoes(False)

    End Sub

    Private Sub chk_Cores_Unchecked(sender As Object, e As RoutedEventArgs) Handles chk_Cores.Unchecked
        Limpa_Mensagens_Erro(Me)

    End Sub


End Class
