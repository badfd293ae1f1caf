' Drives the ICMS section of the tax-class screen. Choosing a CST or CSOSN item passes that item's
' Configuracoes_Tela_ICMS to Prepara_Interface. Prepara_Interface runs Prepara_ICMS_Normal, then
' Prepara_ICMS_Substituicao, then applies code-specific visibility overrides, so the order of
' these three steps decides which setting wins. Both Prepara methods first uncheck and disable
' every base-of-calculation option, then re-enable or force one according to the configuration.
' Check-box, combo and text-box handlers keep dependent controls in step, for instance checking a
' base when its value turns positive or copying a reduction percentage into the desoneration
' percentage. The current configuration is kept in _Configuracao_Atual, and several handlers read
' and write the edited line through Tela_Pai.Controlador.Controlador_Operacoes.Linha.
Imports S9_Classes
Imports S9_Ambiente.Enumerador.Movimento
Imports System.Windows.Media.Animation
Imports S9_Ambiente.Enumerador
Imports System.Windows.Media
Imports System.Windows.Controls
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports JaltaRio_Funcoes.Opacidade
Imports S9_Funcoes
Imports System.Windows.Input

Public Class UC_Classes_Impostos_Imposto_ICMS
    ''' <summary>
    ''' Configuration last passed to Prepara_Interface. It stays Nothing until a CST or CSOSN item
    ''' has been chosen, and Valor_Percentual_Diferido_TextChanged does nothing while it is Nothing.
    ''' </summary>
    Private _Configuracao_Atual As Configuracoes_Tela_ICMS

    'Funções e Objetos Locais
    Public ReadOnly Property Tela_Pai As TaxClassTaxesScreen
        Get
            ' The parent screen is looked up in the logical tree once and cached in this Static
            ' local, which VB keeps per instance of the control. If the lookup returns Nothing, it
            ' is simply retried on the next read. Callers dereference Tela_Pai.Controlador
            ' directly.
            Static _Tela_Pai As TaxClassTaxesScreen
            If _Tela_Pai Is Nothing Then _Tela_Pai = Arvore_Logica.Localiza_Logical_Parent(Of TaxClassTaxesScreen)(Me, Nothing)
            Return _Tela_Pai
        End Get
    End Property

    Private Sub Calcula_ICMS_Normal_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Calcula_ICMS_Normal.Checked
        ' The content is made Visible before Exibir runs, so the animation plays on a visible
        ' element. The Unchecked handler collapses it again.
        ICMS_Normal_Conteudo.Visibility = Windows.Visibility.Visible
        ICMS_Normal_Conteudo.Exibir(100, 0, Nothing, True)
    End Sub

    Private Sub Calcula_ICMS_Normal_Unchecked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Calcula_ICMS_Normal.Unchecked
        ' Collapsing is handed to Ocultar as a callback instead of being done here, so the panel
        ' stays in the layout until Ocultar invokes it. Subtrair_ICMS_Normal is cleared as well,
        ' keeping it off whenever normal ICMS is not calculated. Prepara_ICMS_Substituicao later
        ' derives it from this box's state.
        ICMS_Normal_Conteudo.Ocultar(100, 0, Sub() Me.ICMS_Normal_Conteudo.Visibility = Windows.Visibility.Collapsed, True)
        Subtrair_ICMS_Normal.IsChecked = False
    End Sub

    Private Sub Calcula_ICMS_Substituicao_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Calcula_ICMS_Substituicao.Checked
        ' Same show pattern as the normal section: make Visible first, then run Exibir.
        ICMS_Substituicao_Conteudo.Visibility = Windows.Visibility.Visible
        ICMS_Substituicao_Conteudo.Exibir(100, 0, Nothing, True)
    End Sub

    Private Sub Calcula_ICMS_Substituicao_Unchecked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Calcula_ICMS_Substituicao.Unchecked
        ' Unlike the normal section, unchecking substitution does not touch Subtrair_ICMS_Normal.
        ICMS_Substituicao_Conteudo.Ocultar(100, 0, Sub() Me.ICMS_Substituicao_Conteudo.Visibility = Windows.Visibility.Collapsed, True)
    End Sub

    'COMANDOS DE ATUALIZAÇÃO DA TELA
    'Alteração do ComboBox_CST
    Private Sub ComboBox_CST_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBox_CST_ICMS.SelectionChanged
        ' Any real choice (index 1 or above) animates the help text to height 0. Index 0, or no
        ' selection (-1), animates it back to 15.
        If ComboBox_CST_ICMS.SelectedIndex > 0 Then
            Modulo_Animacoes.Animar_Altura(Texto_Ajuda, Nothing, 0, Nothing, 100, 0, Nothing, True)
        Else
            Modulo_Animacoes.Animar_Altura(Texto_Ajuda, Nothing, 15, Nothing, 100, 0, Nothing, True)
        End If

        ' With nothing selected, both ICMS grids are hidden and Prepara_Interface is not called,
        ' so _Configuracao_Atual keeps the previous configuration.
        If Me.ComboBox_CST_ICMS.SelectedItem Is Nothing Then
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_ICMS_Normal, False, Windows.Visibility.Collapsed, Nothing)
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_ICMS_Substituicao, False, Windows.Visibility.Collapsed, Nothing)
        Else
            ComboBox_CST_ICMS.Mensagem_Atencao = ""
            ' Every item in this combo must be a Fonte_Dados_ICMS, or DirectCast throws
            ' InvalidCastException. The warning message is cleared once an item is chosen.
            Prepara_Interface(DirectCast(Me.ComboBox_CST_ICMS.SelectedItem, Fonte_Dados_ICMS).Configuracao)
        End If
    End Sub

    'Alteração do ComboBox_CSOSN
    Private Sub ComboBox_CSOSN_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBox_CSOSN.SelectionChanged
        ' Same height rule as the CST combo: 0 for index 1 or above, 15 otherwise.
        If ComboBox_CSOSN.SelectedIndex > 0 Then
            Modulo_Animacoes.Animar_Altura(Texto_Ajuda, Nothing, 0, Nothing, 100, 0, Nothing, True)
        Else
            Modulo_Animacoes.Animar_Altura(Texto_Ajuda, Nothing, 15, Nothing, 100, 0, Nothing, True)
        End If

        If Me.ComboBox_CSOSN.SelectedItem Is Nothing Then
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_ICMS_Normal, False, Windows.Visibility.Collapsed, Nothing)
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_ICMS_Substituicao, False, Windows.Visibility.Collapsed, Nothing)
        Else
            ' Items must also be Fonte_Dados_ICMS here. This path leaves the combo's
            ' Mensagem_Atencao as it is.
            Prepara_Interface(DirectCast(Me.ComboBox_CSOSN.SelectedItem, Fonte_Dados_ICMS).Configuracao)
        End If
    End Sub
    'FIM DOS COMANDOS

    Private Sub B_Ajuda_ICMS_Formula_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_ICMS_Formula.MouseUp
        ' A new help popup is created on every click, with no check for one already open. The
        ' Static-based help handlers further down do check.
        Dim _Objeto As New Ajuda_ICMS_Formula

        _Objeto.Mostrar(Me, B_Ajuda_ICMS_Formula, Nothing)
    End Sub

    Private Sub B_Ajuda_ICMS_Cod_Antecipacao_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_ICMS_Cod_Antecipacao.MouseUp
        Dim _Objeto As New Ajuda_ICMS_Cod_Antecipacao
        _Objeto.Mostrar(Me, B_Ajuda_ICMS_Cod_Antecipacao, Nothing)
    End Sub

    Private Sub B_Ajuda_Omitir_Opcionais_51_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Omitir_Opcionais_51.MouseUp
        Dim _Objeto As New Ajuda_ICMS_Omitir_51

        _Objeto.Mostrar(Me, B_Ajuda_Omitir_Opcionais_51, Nothing)
    End Sub
    ''' <summary>
    ''' Applies one configuration to the whole section. The two Prepara calls set defaults. The
    ''' code-specific Select Case, the CSOSN check, the 40/41/50 uncheck and the later visibility
    ''' checks then override parts of those defaults.
    ''' </summary>
    Private Sub Prepara_Interface(ByVal Opcoes As Configuracoes_Tela_ICMS)
        Dim Operacao As Classe_Classe_Imposto
        ' Stored before the Prepara calls, so any handler they trigger, such as
        ' Valor_Percentual_Diferido_TextChanged, already sees the new configuration.
        _Configuracao_Atual = Opcoes
        Prepara_ICMS_Normal(Opcoes.Configuracao_Normal)
        Prepara_ICMS_Substituicao(Opcoes.Configuracao_Substituicao)

        'MONTAR ESTRUTURAS DE VISIBILIDADE DEPENDENTE NAS CONFIGURAÇÕES DOS IMPOSTOS

        Select Case Opcoes.Codigo
            ' For 60 and 500, the MVA and maximum-price options of the normal base are hidden,
            ' overriding what Prepara_ICMS_Normal chose for them.
            Case "60", "500"
                Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Base_Normal_MVA, False, Windows.Visibility.Collapsed, Nothing)
                Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Base_Normal_Preco_Tabelado_Maximo, False, Windows.Visibility.Collapsed, Nothing)
                Modulo_Visibilidade.SetVisibilidade_Atual(Normal_MVA, False, Windows.Visibility.Collapsed, Nothing)
            ' For 101, 202 and 203, the normal MVA and both reduction options are hidden. The
            ' other normal bases keep the visibility Prepara_ICMS_Normal gave them.
            Case "101", "203", "202"
                Modulo_Visibilidade.SetVisibilidade_Atual(Normal_MVA, False, Windows.Visibility.Collapsed, Nothing)
                Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Base_Normal_Reduzida, False, Windows.Visibility.Collapsed, Nothing)
                Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Base_Normal_Reduzida_Para, False, Windows.Visibility.Collapsed, Nothing)
            ' 201 and 900 both hide the MVA, fixed-value and maximum-price options. They differ
            ' only in the reduction options, which are hidden for 201 and shown for 900.
            Case "201", "900"
                Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Base_Normal_MVA, False, Windows.Visibility.Collapsed, Nothing)
                Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Base_Normal_Pauta, False, Windows.Visibility.Collapsed, Nothing)
                Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Base_Normal_Preco_Tabelado_Maximo, False, Windows.Visibility.Collapsed, Nothing)
                Modulo_Visibilidade.SetVisibilidade_Atual(Normal_MVA, False, Windows.Visibility.Collapsed, Nothing)
                If Opcoes.Codigo = "201" Then
                    Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Base_Normal_Reduzida, False, Windows.Visibility.Collapsed, Nothing)
                    Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Base_Normal_Reduzida_Para, False, Windows.Visibility.Collapsed, Nothing)
                Else
                    Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Base_Normal_Reduzida, True, Windows.Visibility.Collapsed, Nothing)
                    Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Base_Normal_Reduzida_Para, True, Windows.Visibility.Collapsed, Nothing)
                End If
            ' Any other code shows all six elements. This replaces any hiding Prepara_ICMS_Normal
            ' did for them. For example, a forced product-value base hides the maximum-price, MVA
            ' and fixed-value options there, and they are shown again here.
            Case Else
                Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Base_Normal_MVA, True, Windows.Visibility.Collapsed, Nothing)
                Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Base_Normal_Pauta, True, Windows.Visibility.Collapsed, Nothing)
                Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Base_Normal_Preco_Tabelado_Maximo, True, Windows.Visibility.Collapsed, Nothing)
                Modulo_Visibilidade.SetVisibilidade_Atual(Normal_MVA, True, Windows.Visibility.Collapsed, Nothing)
                Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Base_Normal_Reduzida, True, Windows.Visibility.Collapsed, Nothing)
                Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Base_Normal_Reduzida_Para, True, Windows.Visibility.Collapsed, Nothing)
        End Select

        ' The Simples percentage is shown or hidden only on lines that use CSOSN; otherwise it
        ' keeps its current visibility.
        If Tela_Pai.Controlador.Controlador_Operacoes.Linha.Usar_CSOSN = True Then
            Modulo_Visibilidade.SetVisibilidade_Atual(Percentual_ICMS_Percentual_Simples, Opcoes.Configuracao_Normal.Exibir_ICMS_Simples, Windows.Visibility.Collapsed, Nothing)
        End If

        ' These codes force normal ICMS off after Prepara_ICMS_Normal may have checked it. The
        ' Unchecked handler then hides the content and clears Subtrair_ICMS_Normal, undoing the
        ' value Prepara_ICMS_Substituicao just gave it.
        If {"40", "41", "50"}.Contains(Opcoes.Codigo) Then
            Calcula_ICMS_Normal.IsChecked = False
        End If


        ' Code 101 hides the normal ICMS percentage grid; every other code shows it.
        If Opcoes.Codigo = "101" Then
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Percentual_ICMS_Normal, False, Windows.Visibility.Collapsed, Nothing)
        Else
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Percentual_ICMS_Normal, True, Windows.Visibility.Collapsed, Nothing)
        End If

        ' The separator between the two sections is widened to 70 only when both normal and
        ' substitution ICMS are shown, and shrunk to 0 otherwise. And evaluates both operands.
        If Opcoes.Configuracao_Normal.Exibe_ICMS And Opcoes.Configuracao_Substituicao.Exibe_ICMS Then
            Modulo_Animacoes.Animar_Largura(Separador_ICMS, Nothing, 70, Nothing, 200, 0, Nothing, True)
        Else
            Modulo_Animacoes.Animar_Largura(Separador_ICMS, Nothing, 0, Nothing, 200, 0, Nothing, True)
        End If

        ' The desoneration grid is shown exactly when Esconder_Desoneracao is False.
        Modulo_Visibilidade.SetVisibilidade_Atual(Grid_ICMS_Desonerado, Not Opcoes.Configuracao_Normal.Esconder_Desoneracao, Windows.Visibility.Collapsed, Nothing)

        Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Base_Normal_Isento, Opcoes.Configuracao_Normal.Exibir_Modalidade_Base_Calculo_Isento, Windows.Visibility.Collapsed, Nothing)
        ' Codes in this list hide the average-load options. Any code outside it shows them and
        ' then restores the base that matches the stored load choice.
        If {"00", "20", "40", "41", "50", "51", "60", "101", "102", "103", "300", "400", "500", ""}.Contains(Opcoes.Codigo) Then
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Carga_Media, False, Windows.Visibility.Collapsed, Nothing)
        Else
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Carga_Media, True, Windows.Visibility.Collapsed, Nothing)

            ' This runs after Prepara_ICMS_Substituicao has unchecked every substitution base. A
            ' stored load selection therefore has to reselect its base here (MVA for average load,
            ' positive list for net load), or no base would remain selected.
            If Me.Combo_Carga_Media.SelectedValue IsNot Nothing Then
                If Me.Combo_Carga_Media.SelectedValue = Ex_Enumeradores.Ler_Codigo(Situacao_Carga_Media_ICMS.Carga_Media) Then
                    Base_Substituicao_MVA.IsChecked = True
                ElseIf Me.Combo_Carga_Media.SelectedValue = Ex_Enumeradores.Ler_Codigo(Situacao_Carga_Media_ICMS.Carga_Liquida) Then
                    Base_Substituicao_Lista_Positiva.IsChecked = True
                End If
            End If
        End If

        ' The option to omit optional fields appears only when the configuration allows it and the
        ' line's deferred percentage is exactly 100. For example, 100 shows it and 99 hides it.
        ' When hidden, the line's omit flag is reset to False, so a hidden option never leaves the
        ' flag set. Valor_Percentual_Diferido_TextChanged repeats the same rule, so the two must
        ' be changed together.
        If Opcoes.Configuracao_Normal.Exibir_Omitir_Opcionais_51 = True AndAlso Tela_Pai.Controlador.Controlador_Operacoes.Linha.ICMS_Norm_Percentual_Diferido = 100 Then
            Stack_Omitir_Opcionais_51.Visibility = Windows.Visibility.Visible
        Else
            Tela_Pai.Controlador.Controlador_Operacoes.Linha.ICMS_Norm_Omitir_Opcionais_51 = False
            Stack_Omitir_Opcionais_51.Visibility = Windows.Visibility.Collapsed
        End If

        Operacao = Tela_Pai.Controlador
    End Sub
    ''' <summary>
    ''' Sets up the normal ICMS part from Configuracao_Normal: the title, whether calculation is on
    ''' and locked, the base of calculation, and the deferred-percentage controls.
    ''' </summary>
    Private Sub Prepara_ICMS_Normal(ByVal Configuracao_Normal As Configuracao_ICMS)
        ' Per-instance cache of the last title applied, so the title text is rebuilt only when
        ' Titulo_ICMS changes. A title X becomes "Calcula ICMS X".
        Static _Titulo_ICMS_Normal As String = ""

        'Define Calculo ICMS
        If _Titulo_ICMS_Normal <> Configuracao_Normal.Titulo_ICMS Then
            Modulo_Visibilidade.SetVisibilidade_Atual(Titulo_ICMS_Normal, False, Windows.Visibility.Collapsed, Nothing)
            Titulo_ICMS_Normal.Text = "Calcula ICMS " & Configuracao_Normal.Titulo_ICMS
            Modulo_Visibilidade.SetVisibilidade_Atual(Titulo_ICMS_Normal, True, Windows.Visibility.Collapsed, Nothing)

            _Titulo_ICMS_Normal = Configuracao_Normal.Titulo_ICMS
        End If

        'Define Calculo Obrigatório
        If Configuracao_Normal.Exibe_ICMS = True Then
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_ICMS_Normal, True, Windows.Visibility.Collapsed, Nothing)
            Calcula_ICMS_Normal.IsChecked = True
        Else
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_ICMS_Normal, False, Windows.Visibility.Collapsed, Nothing)
            Calcula_ICMS_Normal.IsChecked = False
        End If
        ' When calculation is mandatory, the box is disabled, locking in whatever Exibe_ICMS set
        ' just above.
        Calcula_ICMS_Normal.IsEnabled = Not Configuracao_Normal.Obrigar_ICMS


        'Define Base Normal
        Modulo_Visibilidade.SetVisibilidade_Atual(Opcoes_Base_Calculo_Normal, True, Windows.Visibility.Collapsed, Nothing)

        ' Every normal base starts unchecked and disabled, so nothing from the previous
        ' configuration remains. The branches below re-enable or force only what this
        ' configuration allows.
        Base_Normal_Preco_Tabelado_Maximo.IsChecked = False
        Base_Normal_Preco_Tabelado_Maximo.IsEnabled = False

        Base_Normal_Valor_Produtos.IsChecked = False
        Base_Normal_Valor_Produtos.IsEnabled = False

        Base_Normal_Pauta.IsChecked = False
        Base_Normal_Pauta.IsEnabled = False
        Valor_Base_Normal_Pauta.IsEnabled = False

        Base_Normal_MVA.IsChecked = False
        Base_Normal_MVA.IsEnabled = False
        Valor_Base_Normal_MVA.IsEnabled = False

        ' A forced product-value base is checked but left disabled, so it cannot be cleared, and
        ' the competing bases are hidden.
        If Configuracao_Normal.Obrigar_Base_Calculo_Normal = Modalidade_ICMS_Normal.Valores_Produtos Then
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Base_Normal_Valor_Produtos, True, Windows.Visibility.Collapsed, Nothing)

            Base_Normal_Valor_Produtos.IsChecked = True

            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Base_Normal_Preco_Tabelado_Maximo, False, Windows.Visibility.Collapsed, Nothing)
            Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Base_Normal_MVA, False, Windows.Visibility.Collapsed, Nothing)
            Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Base_Normal_Pauta, False, Windows.Visibility.Collapsed, Nothing)
        Else
            ' A forced fixed value checks the fixed-value base and enables only its value box; its
            ' check box stays disabled.
            If Configuracao_Normal.Obrigar_Base_Calculo_Normal = Modalidade_ICMS_Normal.Valor_Fixo Then
                Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Base_Normal_Pauta, True, Windows.Visibility.Collapsed, Nothing)

                Base_Normal_Pauta.IsChecked = True

                Valor_Base_Normal_Pauta.IsEnabled = True

                Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Base_Normal_Valor_Produtos, False, Windows.Visibility.Collapsed, Nothing)
                Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Base_Normal_Preco_Tabelado_Maximo, False, Windows.Visibility.Collapsed, Nothing)
                Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Base_Normal_MVA, False, Windows.Visibility.Collapsed, Nothing)
            Else


                ' An exempt base is recorded through the controller, and every normal base option
                ' is hidden.
                If Configuracao_Normal.Obrigar_Base_Calculo_Normal = Modalidade_ICMS_Normal.Isento Then

                    Me.Tela_Pai.Controlador.Controlador_Operacoes.Atribui_Isento_Modalidade_Base_Calculo_Normal()

                    Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Base_Normal_Valor_Produtos, False, Windows.Visibility.Collapsed, Nothing)
                    Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Base_Normal_Preco_Tabelado_Maximo, False, Windows.Visibility.Collapsed, Nothing)
                    Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Base_Normal_Pauta, False, Windows.Visibility.Collapsed, Nothing)
                    Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Base_Normal_MVA, False, Windows.Visibility.Collapsed, Nothing)
                Else

                    ' With no forced base, all options are shown and enabled. A default is checked
                    ' only for product value or fixed value, so any other default leaves no normal
                    ' base checked.
                    Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Base_Normal_Valor_Produtos, True, Windows.Visibility.Collapsed, Nothing)
                    Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Base_Normal_Preco_Tabelado_Maximo, True, Windows.Visibility.Collapsed, Nothing)
                    Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Base_Normal_MVA, True, Windows.Visibility.Collapsed, Nothing)
                    Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Base_Normal_Pauta, True, Windows.Visibility.Collapsed, Nothing)

                    Base_Normal_Valor_Produtos.IsEnabled = True
                    Base_Normal_Preco_Tabelado_Maximo.IsEnabled = True
                    Base_Normal_Pauta.IsEnabled = True
                    Valor_Base_Normal_Pauta.IsEnabled = True
                    Base_Normal_MVA.IsEnabled = True
                    Valor_Base_Normal_MVA.IsEnabled = True

                    Select Case Configuracao_Normal.Base_Calculo_Padrao_Normal
                        Case Modalidade_ICMS_Normal.Valores_Produtos
                            Base_Normal_Valor_Produtos.IsChecked = True
                        Case Modalidade_ICMS_Normal.Valor_Fixo
                            Base_Normal_Pauta.IsChecked = True
                    End Select

                End If
            End If
        End If

        ' Mandatory deferral checks the box and disables it. Otherwise the box is cleared and left
        ' editable, so a previous deferral is not carried over.
        If Configuracao_Normal.Obrigar_ICMS_Diferido = True Then
            Percentual_Diferido.IsChecked = True
            Percentual_Diferido.IsEnabled = False
        Else
            Percentual_Diferido.IsChecked = False
            Percentual_Diferido.IsEnabled = True
        End If

        ' A configured percentage of 0 leaves the box's current value in place instead of writing
        ' 0.
        If Configuracao_Normal.Valor_Percentual_Diferido <> 0 Then
            Valor_Percentual_Diferido.Valor = Configuracao_Normal.Valor_Percentual_Diferido
        End If

        ' Fixar_Valor_ICMS_Diferido locks the percentage box independently of whether deferral
        ' itself is mandatory.
        If Configuracao_Normal.Fixar_Valor_ICMS_Diferido = True Then
            Valor_Percentual_Diferido.IsEnabled = False
        Else
            Valor_Percentual_Diferido.IsEnabled = True
        End If

        ' This only changes visibility; the checked state set above stays even when the stack is
        ' hidden.
        If Configuracao_Normal.Exibir_ICMS_Diferido = True Then
            Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Percentual_Diferido, True, Windows.Visibility.Collapsed, Nothing)
        Else
            Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Percentual_Diferido, False, Windows.Visibility.Collapsed, Nothing)
        End If

    End Sub
    ''' <summary>
    ''' Re-evaluates the omit-optional-fields option whenever the deferred percentage text changes,
    ''' using the same rule as the end of Prepara_Interface. The test reads the line's stored
    ''' ICMS_Norm_Percentual_Diferido, not Valor_Percentual_Diferido.Valor.
    ''' </summary>
    Private Sub Valor_Percentual_Diferido_TextChanged() Handles Valor_Percentual_Diferido.TextChanged
        ' Before any CST or CSOSN item is chosen, there is no configuration to test against.
        If _Configuracao_Atual Is Nothing Then Exit Sub


        If _Configuracao_Atual.Configuracao_Normal.Exibir_Omitir_Opcionais_51 = True AndAlso Tela_Pai.Controlador.Controlador_Operacoes.Linha.ICMS_Norm_Percentual_Diferido = 100 Then
            Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Omitir_Opcionais_51, True, Windows.Visibility.Collapsed, Nothing)
        Else
            Tela_Pai.Controlador.Controlador_Operacoes.Linha.ICMS_Norm_Omitir_Opcionais_51 = False
            Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Omitir_Opcionais_51, False, Windows.Visibility.Collapsed, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Sets up the substitution ICMS part in the same pattern as Prepara_ICMS_Normal: title,
    ''' enabled state, reset of all six bases, then a forced or default base. It runs after
    ''' Prepara_ICMS_Normal, so Calcula_ICMS_Normal already holds its new state when
    ''' Subtrair_ICMS_Normal is derived from it.
    ''' </summary>
    Private Sub Prepara_ICMS_Substituicao(ByVal Configuracao_Substituicao As Configuracao_ICMS)
        'Estática de Titulo_ICMS_Substituicao
        Static _Titulo_ICMS_Substituicao As String = ""

        'Define Calculo ICMS
        If _Titulo_ICMS_Substituicao <> Configuracao_Substituicao.Titulo_ICMS Then
            ' As with the normal title, the text is rebuilt only when Titulo_ICMS differs from the
            ' last one applied, which is held in the per-instance Static above.
            Titulo_ICMS_Substituicao.Ocultar(100, 0, Nothing, True)
            Titulo_ICMS_Substituicao.Text = "Calcula ICMS " & Configuracao_Substituicao.Titulo_ICMS
            Titulo_ICMS_Substituicao.Exibir(100, 0, Nothing, True)

            _Titulo_ICMS_Substituicao = Configuracao_Substituicao.Titulo_ICMS
        End If

        'Define Calculo Obrigatório
        Calcula_ICMS_Substituicao.IsEnabled = Not Configuracao_Substituicao.Obrigar_ICMS

        'Define Base Substituição
        Modulo_Visibilidade.SetVisibilidade_Atual(Opcoes_Base_Calculo_Substituicao, True, Windows.Visibility.Collapsed, Nothing)

        ' All six substitution bases are unchecked and disabled first. Prepara_Interface relies on
        ' this when it reselects a base for average or net load afterwards.
        Base_Substituicao_Preco_Tabela_Maximo_Sugerido.IsChecked = False
        Base_Substituicao_Preco_Tabela_Maximo_Sugerido.IsEnabled = False

        Base_Substituicao_Lista_Negativa.IsChecked = False
        Base_Substituicao_Lista_Negativa.IsEnabled = False

        Base_Substituicao_Lista_Positiva.IsChecked = False
        Base_Substituicao_Lista_Positiva.IsEnabled = False

        Base_Substituicao_Lista_Neutra.IsChecked = False
        Base_Substituicao_Lista_Neutra.IsEnabled = False

        Base_Substituicao_MVA.IsChecked = False
        Base_Substituicao_MVA.IsEnabled = False
        Valor_Base_Substituicao_MVA.IsEnabled = False

        Base_Substituicao_Pauta.IsChecked = False
        Base_Substituicao_Pauta.IsEnabled = False
        Valor_Base_Substituicao_Pauta.IsEnabled = False

        ' Checking fires the handler that shows ICMS_Substituicao_Conteudo, and unchecking fires
        ' the one that hides it. Whether the box can be changed by the user was already set from
        ' Obrigar_ICMS.
        If Configuracao_Substituicao.Exibe_ICMS = True Then
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_ICMS_Substituicao, True, Windows.Visibility.Collapsed, Nothing)
            Calcula_ICMS_Substituicao.IsChecked = True
            ' Turning on substitution also turns on subtraction of the normal tax, when normal
            ' ICMS is checked.
            Subtrair_ICMS_Normal.IsChecked = (Calcula_ICMS_Normal.IsChecked = True)
        Else
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_ICMS_Substituicao, False, Windows.Visibility.Collapsed, Nothing)
            Calcula_ICMS_Substituicao.IsChecked = False
        End If


        ' A forced fixed value checks the fixed-value base, enables its value box and hides every
        ' other substitution base. Its check box stays disabled.
        If Configuracao_Substituicao.Obrigar_Base_Calculo_Subst = Modalidade_ICMS_Subst.Valor_Fixo Then
            Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Base_Substituicao_Pauta, True, Windows.Visibility.Collapsed, Nothing)

            Base_Substituicao_Pauta.IsChecked = True

            Valor_Base_Substituicao_Pauta.IsEnabled = True

            Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Base_Substituicao_MVA, False, Windows.Visibility.Collapsed, Nothing)
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Base_Substituicao_Lista_Positiva, False, Windows.Visibility.Collapsed, Nothing)
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Base_Substituicao_Lista_Neutra, False, Windows.Visibility.Collapsed, Nothing)
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Base_Substituicao_Lista_Negativa, False, Windows.Visibility.Collapsed, Nothing)
            Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Base_Substituicao_Preco_Tabela_Maximo_Sugerido, False, Windows.Visibility.Collapsed, Nothing)
        Else
            ' An exempt substitution base is recorded through the controller, and all substitution
            ' bases are hidden.
            If Configuracao_Substituicao.Obrigar_Base_Calculo_Subst = Modalidade_ICMS_Subst.Isento Then
                Me.Tela_Pai.Controlador.Controlador_Operacoes.Atribui_Isento_Modalidade_Base_Calculo_Substituicao()

                Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Base_Substituicao_MVA, False, Windows.Visibility.Collapsed, Nothing)
                Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Base_Substituicao_Lista_Negativa, False, Windows.Visibility.Collapsed, Nothing)
                Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Base_Substituicao_Lista_Positiva, False, Windows.Visibility.Collapsed, Nothing)
                Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Base_Substituicao_Lista_Neutra, False, Windows.Visibility.Collapsed, Nothing)
                Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Base_Substituicao_Preco_Tabela_Maximo_Sugerido, False, Windows.Visibility.Collapsed, Nothing)
                Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Base_Substituicao_Pauta, False, Windows.Visibility.Collapsed, Nothing)
            Else
                ' With no forced base, everything is shown and enabled. Only the Lista_Positiva
                ' and Valor_Fixo defaults check a base; any other default leaves all six
                ' unchecked.
                Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Base_Substituicao_MVA, True, Windows.Visibility.Collapsed, Nothing)
                Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Base_Substituicao_Lista_Negativa, True, Windows.Visibility.Collapsed, Nothing)
                Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Base_Substituicao_Lista_Positiva, True, Windows.Visibility.Collapsed, Nothing)
                Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Base_Substituicao_Lista_Neutra, True, Windows.Visibility.Collapsed, Nothing)
                Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Base_Substituicao_Preco_Tabela_Maximo_Sugerido, True, Windows.Visibility.Collapsed, Nothing)
                Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Base_Substituicao_Pauta, True, Windows.Visibility.Collapsed, Nothing)

                Base_Substituicao_Lista_Negativa.IsEnabled = True
                Base_Substituicao_Lista_Positiva.IsEnabled = True
                Base_Substituicao_Lista_Neutra.IsEnabled = True
                Base_Substituicao_Preco_Tabela_Maximo_Sugerido.IsEnabled = True
                Base_Substituicao_MVA.IsEnabled = True
                Valor_Base_Substituicao_MVA.IsEnabled = True
                Base_Substituicao_Pauta.IsEnabled = True
                Valor_Base_Substituicao_Pauta.IsEnabled = True

                Select Case Configuracao_Substituicao.Base_Calculo_Padrao_Subst
                    Case Modalidade_ICMS_Subst.Lista_Positiva
                        Base_Substituicao_Lista_Positiva.IsChecked = True
                    Case Modalidade_ICMS_Subst.Valor_Fixo
                        Base_Substituicao_Pauta.IsChecked = True
                End Select
            End If
        End If
        ' The substitution MVA value is reset to 0 on every call, whatever the configuration.
        Valor_Base_Substituicao_MVA.Valor = 0
    End Sub
    ''' <summary>
    ''' Handles Base_Substituicao_Reduzida despite its name. The reduced-value box is made Visible
    ''' and faded from opacity 0 to 1 over 150 ms.
    ''' </summary>
    Private Sub Filiais_Permitidas_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Base_Substituicao_Reduzida.Checked
        Me.Base_Calc_Valor_Reduzida.Visibility = Windows.Visibility.Visible

        Me.Base_Calc_Valor_Reduzida.Animar_Opacidade(0, 1, 150, 0, Nothing, True)
    End Sub
    Private Sub Filiais_Permitidas_Unchecked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Base_Substituicao_Reduzida.Unchecked
        ' Fades the box from 1 to 0 and collapses it in the callback passed to Animar_Opacidade.
        Me.Base_Calc_Valor_Reduzida.Animar_Opacidade(1, 0, 150, 0, Sub() Me.Base_Calc_Valor_Reduzida.Visibility = Windows.Visibility.Collapsed, True)
    End Sub
    Private Sub Valor_Base_Normal_Reduzida_TextChanged() Handles Valor_Base_Normal_Reduzida.TextChanged
        ' A positive reduction checks the reduction base. Zero or a negative value leaves the
        ' check box as it is, so clearing the value never unchecks it.
        If Valor_Base_Normal_Reduzida.Valor > 0 Then
            Me.Base_Normal_Reduzida.IsChecked = True
        End If
    End Sub
    Private Sub Valor_Base_Normal_Valor_Fixo_TextChanged() Handles Valor_Base_Normal_Pauta.TextChanged
        ' Same rule for the normal fixed value: a positive value checks its base, anything else
        ' leaves it unchanged.
        If Valor_Base_Normal_Pauta.Valor > 0 Then
            Me.Base_Normal_Pauta.IsChecked = True
        End If
    End Sub
    Private Sub Valor_Base_Substituicao_Pauta_TextChanged() Handles Valor_Base_Substituicao_Pauta.TextChanged
        ' Same rule for the substitution fixed value.
        If Valor_Base_Substituicao_Pauta.Valor > 0 Then
            Me.Base_Substituicao_Pauta.IsChecked = True
        End If
    End Sub
    ''' <summary>
    ''' Toggles the normal base options. Only Visible counts as open; Hidden or Collapsed both lead
    ''' to showing.
    ''' </summary>
    Private Sub Base_Normal_Selecionada_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Base_Normal_Selecionada.MouseDown
        If Me.Opcoes_Base_Calculo_Normal.Visibility = Windows.Visibility.Visible Then
            Modulo_Visibilidade.SetVisibilidade_Atual(Me.Opcoes_Base_Calculo_Normal, False, Windows.Visibility.Collapsed, Nothing)

            ' A new transform starts at angle 0 and the animation has no From, so the arrow turns
            ' from 0 to 180 over 100 ms.
            Dim _TransformPopup As New RotateTransform()
            _TransformPopup.CenterX = 0.5
            _TransformPopup.CenterY = 0.5
            Me.Seta_Base_Calculo_Normal.RenderTransform = _TransformPopup

            Dim Angulo_Inicial_Esconder = New DoubleAnimation()
            Angulo_Inicial_Esconder.To = 180
            Angulo_Inicial_Esconder.Duration = TimeSpan.FromMilliseconds(100)

            _TransformPopup.BeginAnimation(RotateTransform.AngleProperty, Angulo_Inicial_Esconder)
        Else
            Modulo_Visibilidade.SetVisibilidade_Atual(Me.Opcoes_Base_Calculo_Normal, True, Windows.Visibility.Collapsed, Nothing)

            ' The new transform already sits at 0 here, so the animation to 0 leaves the arrow at
            ' 0 at once.
            Dim _TransformPopup As New RotateTransform()
            _TransformPopup.CenterX = 0.5
            _TransformPopup.CenterY = 0.5
            Me.Seta_Base_Calculo_Normal.RenderTransform = _TransformPopup

            Dim Angulo_Inicial_Esconder = New DoubleAnimation()
            Angulo_Inicial_Esconder.To = 0
            Angulo_Inicial_Esconder.Duration = TimeSpan.FromMilliseconds(100)

            _TransformPopup.BeginAnimation(RotateTransform.AngleProperty, Angulo_Inicial_Esconder)
        End If
    End Sub
    ''' <summary>
    ''' Same toggle as Base_Normal_Selecionada_MouseDown, for the substitution options and their
    ''' arrow.
    ''' </summary>
    Private Sub Base_Substituicao_Selecionada_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Base_Substituicao_Selecionada.MouseDown
        If Me.Opcoes_Base_Calculo_Substituicao.Visibility = Windows.Visibility.Visible Then
            Modulo_Visibilidade.SetVisibilidade_Atual(Me.Opcoes_Base_Calculo_Substituicao, False, Windows.Visibility.Collapsed, Nothing)

            Dim _TransformPopup As New RotateTransform()
            _TransformPopup.CenterX = 0.5
            _TransformPopup.CenterY = 0.5
            Me.Seta_Base_Calculo_Substituicao.RenderTransform = _TransformPopup

            Dim Angulo_Inicial_Esconder = New DoubleAnimation()
            Angulo_Inicial_Esconder.To = 180
            Angulo_Inicial_Esconder.Duration = TimeSpan.FromMilliseconds(100)

            _TransformPopup.BeginAnimation(RotateTransform.AngleProperty, Angulo_Inicial_Esconder)
        Else
            Modulo_Visibilidade.SetVisibilidade_Atual(Me.Opcoes_Base_Calculo_Substituicao, True, Windows.Visibility.Collapsed, Nothing)

            Dim _TransformPopup As New RotateTransform()
            _TransformPopup.CenterX = 0.5
            _TransformPopup.CenterY = 0.5
            Me.Seta_Base_Calculo_Substituicao.RenderTransform = _TransformPopup

            Dim Angulo_Inicial_Esconder = New DoubleAnimation()
            Angulo_Inicial_Esconder.To = 0
            Angulo_Inicial_Esconder.Duration = TimeSpan.FromMilliseconds(100)

            _TransformPopup.BeginAnimation(RotateTransform.AngleProperty, Angulo_Inicial_Esconder)
        End If
    End Sub
    Private Sub Normal_Pauta_Tabela_Preco_Unchecked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Normal_Pauta_Tabela_Preco.Unchecked
        ' When Normal_Pauta_Tabela_Preco is unchecked, the price-table combo's error and warning
        ' messages are cleared.
        IdealSoftComboBox_Tabela_Preco_Normal_Pauta.Mensagem_Erro = String.Empty
        IdealSoftComboBox_Tabela_Preco_Normal_Pauta.Mensagem_Atencao = String.Empty
    End Sub
    Private Sub Base_Substituicao_Tabela_Preco_Unchecked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Substituicao_Pauta_Tabela_Preco.Unchecked
        ' Same clearing for the substitution price-table combo when
        ' Substituicao_Pauta_Tabela_Preco is unchecked.
        IdealSoftComboBox_Tabela_Preco_Subst_Pauta.Mensagem_Erro = String.Empty
        IdealSoftComboBox_Tabela_Preco_Subst_Pauta.Mensagem_Atencao = String.Empty
    End Sub
    Private Sub B_Ajuda_ICMS_Preco_Tabelado_Maximo_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_ICMS_Preco_Tabelado_Maximo.MouseUp
        ' The Static popup is kept per instance. A new one is created only when none exists or the
        ' previous one reports Fechada, so clicks while it is open do nothing.
        Static _Ajuda As Ajuda_ICMS_Preco_Tabelado_Maximo
        If _Ajuda Is Nothing OrElse _Ajuda.Situacao = JaltaRioPopup_Situacao.Fechada Then
            _Ajuda = New Ajuda_ICMS_Preco_Tabelado_Maximo

            _Ajuda.Mostrar(Me, B_Ajuda_ICMS_Preco_Tabelado_Maximo, Nothing)
        End If
    End Sub
    Private Sub B_Ajuda_ICMS_Preco_Tabelado_Maximo_Sugerido_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_ICMS_Preco_Tabelado_Maximo_Sugerido.MouseUp
        ' Opens the same help type as the maximum-price button but keeps its own Static, so each
        ' button can have one popup open at a time.
        Static _Ajuda As Ajuda_ICMS_Preco_Tabelado_Maximo
        If _Ajuda Is Nothing OrElse _Ajuda.Situacao = JaltaRioPopup_Situacao.Fechada Then
            _Ajuda = New Ajuda_ICMS_Preco_Tabelado_Maximo

            _Ajuda.Mostrar(Me, B_Ajuda_ICMS_Preco_Tabelado_Maximo_Sugerido, Nothing)
        End If
    End Sub
    Private Sub Base_Substituicao_MVA_After_UnChecked() Handles Base_Substituicao_MVA.After_UnChecked
        ' While the substitution MVA base is checked, the Substituicao_MVA option is disabled;
        ' unchecking the base enables it again.
        Me.Substituicao_MVA.IsEnabled = True
    End Sub
    Private Sub Base_Substituicao_MVA_After_Checked() Handles Base_Substituicao_MVA.After_Checked
        Me.Substituicao_MVA.IsEnabled = False
    End Sub
    Private Sub Base_Normal_MVA_After_UnChecked() Handles Base_Normal_MVA.After_UnChecked
        ' Same pairing for the normal section: Normal_MVA is disabled while Base_Normal_MVA is
        ' checked.
        Me.Normal_MVA.IsEnabled = True
    End Sub
    Private Sub Base_Normal_MVA_After_Checked() Handles Base_Normal_MVA.After_Checked
        Me.Normal_MVA.IsEnabled = False
    End Sub
    'Ajuda Percentual Aproveitamento
    Private Sub B_Ajuda_Perc_Aproveitamento_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Perc_Aproveitamento.MouseUp
        ' Same reuse rule as the maximum-price help: a new popup only when none exists or the last
        ' one is Fechada.
        Static _Ajuda As Ajuda_ICMS_Perc_Aproveitamento
        If _Ajuda Is Nothing OrElse _Ajuda.Situacao = JaltaRioPopup_Situacao.Fechada Then
            _Ajuda = New Ajuda_ICMS_Perc_Aproveitamento

            _Ajuda.Mostrar(Me, B_Ajuda_Perc_Aproveitamento, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Applies a preset for the chosen load type. No selection exits early, and a value matching
    ''' neither code changes nothing.
    ''' </summary>
    Private Sub Combo_Carga_Media_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles Combo_Carga_Media.SelectionChanged
        If Me.Combo_Carga_Media.SelectedValue Is Nothing Then
            Exit Sub
        End If

        ' Average load sets the substitution base to MVA and the normal base to product value,
        ' with every normal adjustment cleared. Substitution then adds IPI, freight and accessory
        ' expenses, with no reduction.
        If Me.Combo_Carga_Media.SelectedValue = Ex_Enumeradores.Ler_Codigo(Situacao_Carga_Media_ICMS.Carga_Media) Then
            Me.Base_Substituicao_MVA.IsChecked = True
            Me.Base_Normal_Valor_Produtos.IsChecked = True
            Me.Normal_Pauta_Tabela_Preco.IsChecked = False
            Me.Normal_MVA.IsChecked = False
            Me.Base_Normal_Reduzida.IsChecked = False
            Me.Base_Normal_Reduzida_Para.IsChecked = False
            Me.Base_Normal_Soma_IPI.IsChecked = False
            Me.Base_Normal_Soma_Frete.IsChecked = False
            Me.Base_Normal_Soma_Despesas_Acessorias.IsChecked = False
            Me.Base_Substituicao_Reduzida.IsChecked = False
            Me.Base_Substituicao_Reduzida_Para.IsChecked = False
            Me.Base_Substituicao_Soma_IPI.IsChecked = True
            Me.Base_Substituicao_Soma_Frete.IsChecked = True
            Me.Base_Substituicao_Soma_Despesas_Acessorias.IsChecked = True
        ElseIf Me.Combo_Carga_Media.SelectedValue = Ex_Enumeradores.Ler_Codigo(Situacao_Carga_Media_ICMS.Carga_Liquida) Then
            ' Net load uses the same preset with the positive-list base. It also clears
            ' Substituicao_MVA, which the average-load branch does not touch.
            Me.Base_Substituicao_Lista_Positiva.IsChecked = True
            Me.Base_Normal_Valor_Produtos.IsChecked = True
            Me.Normal_Pauta_Tabela_Preco.IsChecked = False
            Me.Normal_MVA.IsChecked = False
            Me.Base_Normal_Reduzida.IsChecked = False
            Me.Base_Normal_Reduzida_Para.IsChecked = False
            Me.Base_Normal_Soma_IPI.IsChecked = False
            Me.Base_Normal_Soma_Frete.IsChecked = False
            Me.Base_Normal_Soma_Despesas_Acessorias.IsChecked = False
            Me.Substituicao_MVA.IsChecked = False
            Me.Base_Substituicao_Reduzida.IsChecked = False
            Me.Base_Substituicao_Reduzida_Para.IsChecked = False
            Me.Base_Substituicao_Soma_IPI.IsChecked = True
            Me.Base_Substituicao_Soma_Frete.IsChecked = True
            Me.Base_Substituicao_Soma_Despesas_Acessorias.IsChecked = True
        End If
    End Sub
    Private Sub Valor_Base_Normal_Reduzida_LostFocus() Handles Valor_Base_Normal_Reduzida.LostFocus
        ' UpdateSource pushes the typed value to the binding source before it is used. When
        ' desoneration is calculated and the reduction is positive, the reduction is copied as-is
        ' into the desoneration percentage, and that binding is pushed too. For example, a
        ' reduction of 30 gives 30.
        Me.Valor_Base_Normal_Reduzida.GetBindingExpression(JaltaRioTextBoxNumerico.ValorProperty).UpdateSource()
        If Me.Valor_Base_Normal_Reduzida.Valor > 0 AndAlso Me.Calcular_ICMS_Desonerado.IsChecked Then
            Me.Percentual_Desoneracao.Valor = Me.Valor_Base_Normal_Reduzida.Valor
            Me.Percentual_Desoneracao.GetBindingExpression(JaltaRioTextBoxNumerico.ValorProperty).UpdateSource()
        End If
    End Sub
    Private Sub Valor_Base_Normal_Reduzida_Para_LostFocus() Handles Valor_Base_Normal_Reduzida_Para.LostFocus
        ' For the reduced-to value, desoneration is 100 minus it. For example, a base reduced to
        ' 30 gives 70. Zero or no desoneration leaves Percentual_Desoneracao unchanged.
        Me.Valor_Base_Normal_Reduzida_Para.GetBindingExpression(JaltaRioTextBoxNumerico.ValorProperty).UpdateSource()
        If Me.Valor_Base_Normal_Reduzida_Para.Valor > 0 AndAlso Me.Calcular_ICMS_Desonerado.IsChecked Then
            Me.Percentual_Desoneracao.Valor = 100 - Me.Valor_Base_Normal_Reduzida_Para.Valor
            Me.Percentual_Desoneracao.GetBindingExpression(JaltaRioTextBoxNumerico.ValorProperty).UpdateSource()
        End If
    End Sub
    Private Sub Calcular_ICMS_Desonerado_After_Checked() Handles Calcular_ICMS_Desonerado.After_Checked
        ' Recomputes desoneration as soon as it is switched on. It uses the reduction value when
        ' Base_Normal_Reduzida is checked, and the reduced-to value otherwise, including when
        ' IsChecked is Nothing. The called handler also pushes its own field's binding.
        If Me.Base_Normal_Reduzida.IsChecked Then
            Valor_Base_Normal_Reduzida_LostFocus()
        Else
            Valor_Base_Normal_Reduzida_Para_LostFocus()
        End If
    End Sub
End Class
