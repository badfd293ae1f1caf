' Manages the general print-settings panel of a layout editor, where the paper format,
' orientation, label model, size and margin inputs all write into the parent screen's
' Controlador_Layout.Linha and set its grid size. When the parent's Grid_Layout already holds
' items, each format, orientation or label change first calls Valida_Campos_Fora_Pagina to see
' whether any item would end past the new printable height or width. If one would and the parent's
' Nao_Validar flag is off, a warning is shown and the combo is set back to its previous item under
' the Nao_Alterar guard; otherwise Altera_Tamanho_Grade applies the new sizes. The parent's
' Valida_Continuar event runs the same check for a proposed margin and can veto it through its
' ByRef Cancelar argument. Tela_Pai must be assigned before the selection, focus and margin
' handlers fire, because they read it without a null check.
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes

''' <summary>
''' Settings panel hosted by a PrintLayoutScreen. It reads that screen's Controlador_Layout.Linha,
''' Grid_Layout and the Nao_Validar, Carregando and Importou_Layout flags, and it writes back into
''' Linha.
''' </summary>
Public Class LayoutPrintSettingsControl
    ''' <summary>
    ''' Reentrancy guard. While True, the three SelectionChanged handlers return at once, so setting
    ''' a combo's SelectedItem from code to undo a rejected choice does not validate again or show
    ''' the warning a second time.
    ''' </summary>
    Public Property Nao_Alterar As Boolean
    ''' <summary>
    ''' WithEvents backing field, so assigning Tela_Pai also attaches _Tela_Pai_Valida_Continuar to
    ''' the new screen's Valida_Continuar event and detaches it from any previous screen.
    ''' </summary>
    Private WithEvents _Tela_Pai As PrintLayoutScreen
    Public Property Tela_Pai As PrintLayoutScreen
        Set(value As PrintLayoutScreen)
            _Tela_Pai = value
        End Set
        Get
            Return _Tela_Pai
        End Get
    End Property

#Region " Geral "
    ''' <summary>
    ''' When the name box loses focus, looks for an existing layout with the typed name and the
    ''' current layout type, and opens it through the parent's Editar. A disabled box, a blank name
    ''' or an imported layout skips the lookup.
    ''' </summary>
    Private Sub TextBox_Nome_LostFocus(sender As Object, e As RoutedEventArgs) Handles TextBox_Nome.LostFocus
        If TextBox_Nome.IsEnabled Then
            If String.IsNullOrWhiteSpace(TextBox_Nome.Text) Then
                Exit Sub
            End If

            ' An imported layout already has its content, so a matching name must not replace it
            ' with a stored layout.
            If Tela_Pai.Importou_Layout Then
                Exit Sub
            End If

            Dim Codigo As Integer

            Codigo = Tela_Pai.Controlador_Layout.Retorna_Ordem_Layout(TextBox_Nome.Text, Tela_Pai.Controlador_Layout.Linha.Tipo_Layout)


            ' A result of 0 or below means no match was found, and the screen stays on the layout
            ' being edited.
            If Codigo > 0 Then
                Tela_Pai.Editar(Codigo, True, 0, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Focusing any of the three combos clears the parent's Nao_Validar, so the out-of-page warning
    ''' and the revert apply to changes the user makes from then on.
    ''' </summary>
    Private Sub ComboBox_Formato_GotFocus(sender As Object, e As RoutedEventArgs) Handles ComboBox_Formato.GotFocus
        Tela_Pai.Nao_Validar = False
    End Sub

    ''' <summary>
    ''' Handles a new paper format. A Zebra choice needs the Label licence. With items on the grid,
    ''' the new format and a possibly adjusted orientation are checked against the item positions
    ''' before the grid is resized.
    ''' </summary>
    Private Sub ComboBox_Formato_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBox_Formato.SelectionChanged
        ' Nao_Alterar is set while a rejected format is restored from code, and this line stops
        ' that restore from running the whole handler again.
        If Nao_Alterar Then Return
        If e.AddedItems.Count = 0 Then Exit Sub

        '------------------------------------------------------------------
        ' Soh tem esse problema de selecao de etiqueta na do Zebra
        '------------------------------------------------------------------
        If ComboBox_Formato.SelectedValue = Ex_Enumeradores.Ler_Codigo(Enumerador.Layout_Configuravel.Enum_Formato.Zebra) Then
            '------------------------------------------------------------------
            ' Verifica se possui licenca
            '------------------------------------------------------------------
            If Not Tela_Pai.Controlador_Layout.Possui_Licenca_Label Then
                ' Without the licence the combo falls back to its first item. This assignment
                ' raises SelectionChanged again, and that nested run handles the fallback item
                ' before the dialog below appears.
                ComboBox_Formato.SelectedIndex = 0

                Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Atenção", _
                                     "O módulo Label, vendido separadamente, permite a impressão de etiquetas em impressoras térmicas." & vbCrLf & vbCrLf & _
                                     "Consulte o site www.fornecedor.example para obter maiores informações.",
                                     Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, ComboBox_Formato, Nothing, "", TextAlignment.Center, False, True, False)

                Exit Sub
            End If
        End If

        ' Declared without a type, so both variables are Object, and the .Codigo access further
        ' down is resolved at run time.
        Dim Orientacao_Nova
        Dim Orientacao_Anterior

        ' With an empty grid nothing can fall outside the page, so the sizes are applied without
        ' any check.
        If Tela_Pai.Grid_Layout.Lista_Itens.Count > 0 Then
            Orientacao_Anterior = If(e.RemovedItems.Count = 0, Nothing, e.RemovedItems(0))
            Orientacao_Nova = If(ComboBox_Orientacao.SelectedItem Is Nothing, Listas_Campos_Disponiveis.Enum_Orientacao.Normal,
                                  CType(ComboBox_Orientacao.SelectedItem, Enum_Combo).Valor)

            If Orientacao_Anterior IsNot Nothing Then
                ' When the deselected format item has Codigo "S", the orientation is first derived
                ' from the grid's current shape. Writing ComboBox_Orientacao.SelectedValue here
                ' raises that combo's own SelectionChanged, which is not held back by Nao_Alterar.
                If Orientacao_Anterior.Codigo = "S" Then
                    ' A grid taller than it is wide maps to Normal, otherwise to Deitado. For
                    ' example, Altura_Grid 297 with Largura_Grid 210 selects Normal.
                    If Tela_Pai.Controlador_Layout.Linha.Altura_Grid > Tela_Pai.Controlador_Layout.Linha.Largura_Grid Then
                        ComboBox_Orientacao.SelectedValue = Ex_Enumeradores.Ler_Codigo(Listas_Campos_Disponiveis.Enum_Orientacao.Normal)
                    Else
                        ComboBox_Orientacao.SelectedValue = Ex_Enumeradores.Ler_Codigo(Listas_Campos_Disponiveis.Enum_Orientacao.Deitado)
                    End If

                    ' Reads back the value that was just set, so the check below uses the
                    ' orientation the combo really holds. Any other code falls back to the
                    ' selected item's Valor.
                    Select Case ComboBox_Orientacao.SelectedValue
                        Case Ex_Enumeradores.Ler_Codigo(Listas_Campos_Disponiveis.Enum_Orientacao.Normal)
                            Orientacao_Nova = Listas_Campos_Disponiveis.Enum_Orientacao.Normal
                        Case Ex_Enumeradores.Ler_Codigo(Listas_Campos_Disponiveis.Enum_Orientacao.Deitado)
                            Orientacao_Nova = Listas_Campos_Disponiveis.Enum_Orientacao.Deitado
                        Case Else
                            Orientacao_Nova = CType(ComboBox_Orientacao.SelectedItem, Enum_Combo).Valor
                    End Select
                End If
            End If

            ' The format to check comes from e.AddedItems(0), the item just chosen, paired with
            ' the orientation worked out above.
            If Valida_Campos_Fora_Pagina(CType(e.AddedItems(0), Enum_Combo).Valor, Orientacao_Nova) Then
                ' When Nao_Validar is True, the failing check shows nothing, keeps the new format
                ' and leaves the grid size unchanged.
                If Not Tela_Pai.Nao_Validar Then
                    Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Atenção", "Existem campos fora da área disponível para o redimensionamento.",
                                        Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, ComboBox_Formato, Nothing, "", TextAlignment.Center, False, True, False)

                    Nao_Alterar = True

                    ComboBox_Formato.SelectedItem = Orientacao_Anterior

                    Nao_Alterar = False
                End If
            Else
                ' The check passed, so the grid is resized for the new format.
                Altera_Tamanho_Grade()
            End If
        Else
            Altera_Tamanho_Grade()
        End If

        ' Runs on every path past the early exits, including after a revert or a skipped check, so
        ' the label-size display is refreshed whatever the outcome.
        Tela_Pai.Controlador_Layout.Envia_Propriedade_Alterada("Exibir_Tamanho_Etiqueta")
    End Sub

    Private Sub ComboBox_Orientacao_GotFocus(sender As Object, e As RoutedEventArgs) Handles ComboBox_Orientacao.GotFocus
        Tela_Pai.Nao_Validar = False
    End Sub

    ''' <summary>
    ''' Same flow as the format handler, but for orientation. The format to check is the current
    ''' format selection, and the orientation is the item just chosen.
    ''' </summary>
    Private Sub ComboBox_Orientacao_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBox_Orientacao.SelectionChanged
        If Nao_Alterar Then Return
        If e.AddedItems.Count = 0 Then Exit Sub

        If Tela_Pai.Grid_Layout.Lista_Itens.Count > 0 Then
            Dim Orientacao_Anterior
            Orientacao_Anterior = If(e.RemovedItems.Count = 0, Nothing, e.RemovedItems(0))

            ' With no format selected, the check assumes Folha_A4. If the format is neither paper
            ' size nor Zebra, the maximum sizes stay 0, so any item with a positive size counts as
            ' outside.
            If Valida_Campos_Fora_Pagina(If(ComboBox_Formato.SelectedItem Is Nothing, Enumerador.Layout_Configuravel.Enum_Formato.Folha_A4,
                                            CType(ComboBox_Formato.SelectedItem, Enum_Combo).Valor), CType(e.AddedItems(0), Enum_Combo).Valor) Then

                If Not Tela_Pai.Nao_Validar Then
                    Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Atenção", "Existem campos fora da área disponível para o redimensionamento.",
                                        Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing,
                                        ComboBox_Orientacao, Nothing, "", TextAlignment.Center, False, True, False)

                    Nao_Alterar = True

                    ' Restores the orientation that was deselected, under the Nao_Alterar guard.
                    ' It is Nothing when there was no previous orientation.
                    ComboBox_Orientacao.SelectedItem = Orientacao_Anterior

                    Nao_Alterar = False
                End If
            Else
                Altera_Tamanho_Grade()
            End If
        Else
            Altera_Tamanho_Grade()
        End If

        Tela_Pai.Controlador_Layout.Envia_Propriedade_Alterada("Exibir_Tamanho_Etiqueta")
    End Sub

    Private Sub ComboBox_Etiqueta_GotFocus(sender As Object, e As RoutedEventArgs) Handles ComboBox_Etiqueta.GotFocus
        Tela_Pai.Nao_Validar = False
    End Sub

    ''' <summary>
    ''' Handles a new label model. The check must use the new model's size and column or margin
    ''' settings, and those settings may need to be put back if the model is rejected.
    ''' </summary>
    Private Sub ComboBox_Etiqueta_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBox_Etiqueta.SelectionChanged
        If Nao_Alterar Then Return
        If e.AddedItems.Count = 0 Then Exit Sub

        If Tela_Pai.Grid_Layout.Lista_Itens.Count > 0 Then
            Dim Etiqueta_Anterior
            ' Read from SelectedItem and not e.AddedItems, so it can be Nothing and is handled by
            ' the first branch below.
            Dim Etiqueta_Nova = CType(ComboBox_Etiqueta.SelectedItem, Informacoes_Etiquetas)

            Etiqueta_Anterior = If(e.RemovedItems.Count = 0, Nothing, e.RemovedItems(0))

            Dim Colunas_Anterior = Tela_Pai.Controlador_Layout.Linha.Colunas
            Dim Margem_Direita_Anterior = Tela_Pai.Controlador_Layout.Linha.Margem_Direita
            Dim Margem_Esquerda_Anterior = Tela_Pai.Controlador_Layout.Linha.Margem_Esquerda
            Dim Margem_Superior_Anterior = Tela_Pai.Controlador_Layout.Linha.Margem_Superior
            Dim Margem_Inferior_Anterior = Tela_Pai.Controlador_Layout.Linha.Margem_Inferior

            '------------------------------------------------------------------------
            ' Se passou outra etiqueta, vai procura-la pra pegar o tamanho dela.
            ' Caso contrario, tem que soh verificar o "margin", porque como eh
            ' etiqueta personalizada e os campos de largura e altura estao vindo
            ' habilitados para digitacao, o tamanho eh escolhido pelo usuario, sendo
            ' assim, os campos vem com valores a mais, colocados pelo usuario. Sendo
            ' assim, o sistema estara validando que o campo eh maior do que a etiqueta,
            ' pois a impressao dele soh estara comecando no margen superior e de
            ' largura "Margin" para o centro do papel. O usuario nao sabia disso de
            ' inicio, mas deve ao menos ser avisado de que tendo esse valor setado,
            ' ele deve comecar o layout a partir do top+margin e esquerda + margin
            '------------------------------------------------------------------------
            If Etiqueta_Nova Is Nothing Then
                ' With no model object, a temporary one is built from the current grid size, so
                ' the Zebra branch of the check compares items against the grid as it stands.
                Dim Etiqueta = New Informacoes_Etiquetas With {.Altura = Tela_Pai.Controlador_Layout.Linha.Altura_Grid,
                                                               .Largura = Tela_Pai.Controlador_Layout.Linha.Largura_Grid}

                Etiqueta_Nova = Etiqueta
            Else
                ' For the model with Codigo 999, the selected list object itself gets the current
                ' grid height and width. The check then measures against the grid, and the combo's
                ' item keeps these values afterwards.
                If Etiqueta_Nova.Codigo = 999 Then
                    Etiqueta_Nova.Altura = Tela_Pai.Controlador_Layout.Linha.Altura_Grid
                    Etiqueta_Nova.Largura = Tela_Pai.Controlador_Layout.Linha.Largura_Grid
                Else
                    '------------------------------------------------------------------------
                    ' Como cada modelo de etiqueta tem posicoes de margens minimas, ja
                    ' coloca o valor da margin minima, porque se for por padrao, a hora que
                    ' escolhesse impressora, se ela aceitasse margens menores, ficaria com
                    ' o padrao, entao sem mudar o modelo de etiqueta, das margens, ja nao
                    ' centralizaria no centro da etiqueta, porque nunca alteraria as margens
                    ' Ex.: Foi setada anteriormente em "Essencial" com margens em 2, 2  - Impressora Tal
                    ' Ai com isso o usuario faz as coisas. Depois setou como personalizada
                    ' com margens 10,10,10,10 - Impressora Qual (esta aceitou as margens)
                    ' Ex.: Ai agora nao consegue ver o que foi impresso, foi alterado o modelo
                    ' de etiqueta, mas continua com as antigas margens - que para ela nao eram
                    ' as padrao. Por isso, altere as margens para zero, por padrao sempre
                    ' e la na comboBox_orientacao.SelectionChanged, vai tratar as margens, e
                    ' como elas foram alteradas, entao nao validou as novas margens ainda,
                    ' ai acerta tudo automaticamente.
                    '------------------------------------------------------------------------
                    Tela_Pai.Controlador_Layout.Linha.Colunas = Etiqueta_Nova.Colunas
                    ' Zeroing the margins before the check below makes Valida_Campos_Fora_Pagina
                    ' read 0 for the right and bottom margins. These writes and the Colunas change
                    ' are undone when the selection is reverted.
                    Tela_Pai.Controlador_Layout.Linha.Margem_Direita = 0
                    Tela_Pai.Controlador_Layout.Linha.Margem_Esquerda = 0
                    Tela_Pai.Controlador_Layout.Linha.Margem_Superior = 0
                    Tela_Pai.Controlador_Layout.Linha.Margem_Inferior = 0
                End If
            End If

            ' With no format selected, the check assumes Zebra here, unlike the Folha_A4 default
            ' in the other handlers. Orientation is fixed to Normal, which only matters for the
            ' paper formats. Modelo_Etiqueta is used only by the Zebra branch.
            If Valida_Campos_Fora_Pagina(If(ComboBox_Formato.SelectedItem Is Nothing, Enumerador.Layout_Configuravel.Enum_Formato.Zebra,
                                            CType(ComboBox_Formato.SelectedItem, Enum_Combo).Valor),
                                            Listas_Campos_Disponiveis.Enum_Orientacao.Normal,
                                            Modelo_Etiqueta:=Etiqueta_Nova) Then
                If Not Tela_Pai.Nao_Validar Then
                    Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Atenção", "Existem campos fora da área disponível para o redimensionamento.",
                                        Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, ComboBox_Etiqueta, Nothing, "", TextAlignment.Center, False, True, False)

                    Nao_Alterar = True

                    ComboBox_Etiqueta.SelectedItem = Etiqueta_Anterior

                    ' Undoes the column and margin writes from the model branch, so a rejected
                    ' model leaves Linha as it was.
                    Tela_Pai.Controlador_Layout.Linha.Colunas = Colunas_Anterior
                    Tela_Pai.Controlador_Layout.Linha.Margem_Direita = Margem_Direita_Anterior
                    Tela_Pai.Controlador_Layout.Linha.Margem_Esquerda = Margem_Esquerda_Anterior
                    Tela_Pai.Controlador_Layout.Linha.Margem_Superior = Margem_Superior_Anterior
                    Tela_Pai.Controlador_Layout.Linha.Margem_Inferior = Margem_Inferior_Anterior

                    Nao_Alterar = False
                End If
            Else
                Altera_Tamanho_Grade()
            End If
        Else
            Altera_Tamanho_Grade()
        End If

        Tela_Pai.Controlador_Layout.Envia_Propriedade_Alterada("Exibir_Tamanho_Etiqueta")
    End Sub

    ''' <summary>
    ''' All eight size and margin inputs go straight to Altera_Tamanho_Grade, with no out-of-page
    ''' check. Margin values are checked separately through the parent's Valida_Continuar event.
    ''' </summary>
    Private Sub TextBox_Margens_Valor_Changed(sender As Object, e As RoutedEventArgs) Handles TextBox_Altura_Etiqueta.Valor_Changed,
                                                                                              TextBox_Largura_Etiqueta.Valor_Changed,
                                                                                              TextBox_Altura_Layout.Valor_Changed,
                                                                                              TextBox_Largura_Layout.Valor_Changed,
                                                                                              TextBox_Margem_Superior.Valor_Changed,
                                                                                              TextBox_Margem_Inferior.Valor_Changed,
                                                                                              TextBox_Margem_Esquerda.Valor_Changed,
                                                                                              TextBox_Margem_Direita.Valor_Changed
        Altera_Tamanho_Grade()
    End Sub

    Private Sub B_Ajuda_Geral_Margens_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Geral_Margens.MouseUp
        ' A Static local keeps one popup per panel instance across clicks. A new one is created
        ' and shown only when there is none yet or the last one is closed, so repeated clicks
        ' never stack popups. The three help handlers below follow the same pattern.
        Static Ajuda_Geral_Margens As Ajuda_Geral_Margens

        If Ajuda_Geral_Margens Is Nothing OrElse Ajuda_Geral_Margens.Situacao = JaltaRioPopup_Situacao.Fechado Then
            Ajuda_Geral_Margens = New Ajuda_Geral_Margens

            Ajuda_Geral_Margens.Mostrar(Me, B_Ajuda_Geral_Margens, Nothing)
        End If
    End Sub

    '------------------------------------------------------------------------
    ' Nesta margem mostra a quantidade de colunas que precisa para rodar
    ' o layout, sem ultrapassar a largura da pagina, no caso de papel
    ' normal, por exemplo, com 4 colunas, ja ultrapassa a pagina.
    ' Isso ocorre em impressoras termicas
    '------------------------------------------------------------------------
    Private Sub B_Ajuda_Colunas_Click(sender As Object, e As RoutedEventArgs) Handles B_Ajuda_Colunas.Click
        Static Ajuda_Colunas As Ajuda_Configuracao_Colunas

        If Ajuda_Colunas Is Nothing OrElse Ajuda_Colunas.Situacao = JaltaRioPopup_Situacao.Fechado Then
            Ajuda_Colunas = New Ajuda_Configuracao_Colunas

            Ajuda_Colunas.Mostrar(Me, B_Ajuda_Colunas, Nothing)
        End If
    End Sub

    '------------------------------------------------------------------------
    ' Algumas etiquetas aceitam margens menores do que as que o sistema
    ' esta informando, por isso, quando seleciona um desses modelos,
    ' mostra um texto informando a margem minima que deve ficar para
    ' ter certeza da impressao
    '------------------------------------------------------------------------
    Private Sub B_Ajuda_Etiquetas_Margens_Click(sender As Object, e As RoutedEventArgs) Handles B_Ajuda_Etiquetas_Margens.Click
        Static Ajuda_Etiquetas_Margens As Ajuda_Configuracao_Etiquetas_Margens

        If Ajuda_Etiquetas_Margens Is Nothing OrElse Ajuda_Etiquetas_Margens.Situacao = JaltaRioPopup_Situacao.Fechado Then
            Ajuda_Etiquetas_Margens = New Ajuda_Configuracao_Etiquetas_Margens

            Ajuda_Etiquetas_Margens.Mostrar(Me, B_Ajuda_Etiquetas_Margens, Nothing)
        End If
    End Sub

    '------------------------------------------------------------------------
    ' Mostra os tamanhos de cada etiqueta para informacoes, pq cada uma
    ' tem um tamanho e deixar os usuarios confusos, com centrimetro no papel
    ' ficando mais facil
    '------------------------------------------------------------------------
    Private Sub B_Ajuda_Etiqueta_Tamanho_Click(sender As Object, e As RoutedEventArgs) Handles B_Ajuda_Etiqueta_Tamanho.Click
        Static Ajuda_Etiqueta_Tamanho As Ajuda_Configuracao_Tamanho

        If Ajuda_Etiqueta_Tamanho Is Nothing OrElse Ajuda_Etiqueta_Tamanho.Situacao = JaltaRioPopup_Situacao.Fechado Then
            Ajuda_Etiqueta_Tamanho = New Ajuda_Configuracao_Tamanho

            Ajuda_Etiqueta_Tamanho.Mostrar(Me, B_Ajuda_Etiqueta_Tamanho, Nothing)
        End If
    End Sub

#End Region

#Region " Metodos de Validacao "
    ''' <summary>
    ''' Returns True when at least one item on the parent's Grid_Layout ends beyond the printable
    ''' height or width for the given format and orientation. Tipo_Margem with Valor_Margem lets a
    ''' caller test a proposed margin before it is stored, and Modelo_Etiqueta supplies the label
    ''' size for Zebra.
    ''' </summary>
    Private Function Valida_Campos_Fora_Pagina(Formato As Enumerador.Layout_Configuravel.Enum_Formato,
                                               Orientacao As Listas_Campos_Disponiveis.Enum_Orientacao,
                                               Optional Tipo_Margem As Classe_Layout_Impressao.Tipo_Margem = Classe_Layout_Impressao.Tipo_Margem.Nenhum,
                                               Optional Valor_Margem As Integer = 0,
                                               Optional Modelo_Etiqueta As Informacoes_Etiquetas = Nothing) As Boolean

        Dim Altura_Maxima As Integer
        Dim Largura_Maxima As Integer

        Dim Margem_Direita As Integer = 0
        Dim Margem_Inferior As Integer = 0

        Altura_Maxima = 0
        Largura_Maxima = 0

        With Tela_Pai.Controlador_Layout.Linha
            ' Only the right and bottom margins take part in the limits, and a proposed value
            ' replaces the stored one only for the matching Tipo_Margem. A proposed left or top
            ' margin is therefore checked against the stored margins.
            Margem_Direita = If(Tipo_Margem = Classe_Layout_Impressao.Tipo_Margem.Margem_Direita, Valor_Margem, .Margem_Direita)
            Margem_Inferior = If(Tipo_Margem = Classe_Layout_Impressao.Tipo_Margem.Margem_Inferior, Valor_Margem, .Margem_Inferior)
        End With

        ' Formats with no Case here leave both limits at 0.
        Select Case Formato
            Case Enumerador.Layout_Configuravel.Enum_Formato.Folha_A4
                If Orientacao = Listas_Campos_Disponiveis.Enum_Orientacao.Normal Then
                    ' Example for Folha_A4 Normal with Margem_Inferior 10 and Margem_Direita 5:
                    ' height limit 287 and width limit 205. An item at Linha_Inicio 280 with
                    ' Altura 10 ends at 290, so it is reported.
                    Altura_Maxima = 297 - Margem_Inferior
                    Largura_Maxima = 210 - Margem_Direita
                Else
                    Altura_Maxima = 210 - Margem_Inferior
                    Largura_Maxima = 297 - Margem_Direita
                End If
            Case Enumerador.Layout_Configuravel.Enum_Formato.Oficio_215_x_350_mm
                If Orientacao = Listas_Campos_Disponiveis.Enum_Orientacao.Normal Then
                    Altura_Maxima = 280 - Margem_Inferior
                    Largura_Maxima = 216 - Margem_Direita
                Else
                    Altura_Maxima = 216 - Margem_Inferior
                    Largura_Maxima = 280 - Margem_Direita
                End If
            ' For the Etiqueta format, layouts of type Etiqueta_Nota_Fiscal or
            ' Etiqueta_Pre_Cadastrada are limited by the stored label size, and other layout types
            ' by the grid size. Margins are not subtracted in this Case.
            Case Enumerador.Layout_Configuravel.Enum_Formato.Etiqueta
                If {Ex_Enumeradores.Ler_Codigo(Enumerador.Layout_Configuravel.Enum_Tipos_Layout.Etiqueta_Nota_Fiscal),
                    Ex_Enumeradores.Ler_Codigo(Enumerador.Layout_Configuravel.Enum_Tipos_Layout.Etiqueta_Pre_Cadastrada)}.Contains(Tela_Pai.Controlador_Layout.Linha.Tipo_Layout) Then
                    Altura_Maxima = Tela_Pai.Controlador_Layout.Linha.Etiqueta_Altura
                    Largura_Maxima = Tela_Pai.Controlador_Layout.Linha.Etiqueta_Largura
                Else
                    Altura_Maxima = Tela_Pai.Controlador_Layout.Linha.Altura_Grid
                    Largura_Maxima = Tela_Pai.Controlador_Layout.Linha.Largura_Grid
                End If
            ' Zebra uses the given model's size first, then the stored label size when
            ' Linha.Modelo_Etiqueta is 999. In any other case both limits stay 0, so any item with
            ' a positive extent is reported.
            Case Enumerador.Layout_Configuravel.Enum_Formato.Zebra
                If Modelo_Etiqueta IsNot Nothing Then
                    Altura_Maxima = Modelo_Etiqueta.Altura
                    Largura_Maxima = Modelo_Etiqueta.Largura
                ElseIf Tela_Pai.Controlador_Layout.Linha.Modelo_Etiqueta = 999 Then
                    Altura_Maxima = Tela_Pai.Controlador_Layout.Linha.Etiqueta_Altura
                    Largura_Maxima = Tela_Pai.Controlador_Layout.Linha.Etiqueta_Largura
                End If
        End Select

        'Retorna itens e posicao sem a margem dos lados
        Dim Itens = From Item As JaltaRioLayoutConfiguravelItem In Tela_Pai.Grid_Layout.Items
                    Where Item.Linha_Inicio + Item.Altura > Altura_Maxima OrElse
                          Item.Coluna_Inicio + Item.Largura > Largura_Maxima Select Item

        ' An item counts as outside when its start row plus height, or its start column plus
        ' width, is greater than the limit. Ending exactly on the limit is allowed: Coluna_Inicio
        ' 200 with Largura 10 passes a width limit of 210.
        Return Itens.Count > 0

    End Function

#End Region

#Region " Controles da tela "
    ''' <summary>
    ''' Handles the parent's Valida_Continuar event for a margin change. It runs the out-of-page
    ''' check with the proposed margin and sets the ByRef Cancelar so the parent can refuse the
    ''' change.
    ''' </summary>
    Private Sub _Tela_Pai_Valida_Continuar(Tipo_Margem As Classe_Layout_Impressao.Tipo_Margem, Valor_Anterior As Integer, Valor_Novo As Integer, ByRef Cancelar As Boolean) Handles _Tela_Pai.Valida_Continuar
        ' A change from 0 to 0 cannot move any limit, so the check is skipped and Cancelar is left
        ' as the caller passed it.
        If Valor_Anterior = 0 AndAlso Valor_Novo = 0 Then Exit Sub

        Dim Etiqueta As Informacoes_Etiquetas = Nothing

        '------------------------------------------------------------------
        ' Soh tem esse problema de selecao de etiqueta na do Zebra
        '------------------------------------------------------------------
        If ComboBox_Etiqueta.SelectedItem IsNot Nothing Then
            Etiqueta = CType(ComboBox_Etiqueta.SelectedItem, Informacoes_Etiquetas)

            ' When the selected model has Codigo 999, margin changes are never checked here.
            If Etiqueta.Codigo = 999 Then
                Exit Sub
            End If
        End If

        ' Uses the current format and orientation, defaulting to Folha_A4 and Normal when nothing
        ' is selected. For example, with Folha_A4 Normal and a proposed Margem_Direita of 20, the
        ' width limit is 190, and an item with Coluna_Inicio 185 and Largura 10 cancels the
        ' change.
        If Valida_Campos_Fora_Pagina(If(ComboBox_Formato.SelectedItem Is Nothing, Enumerador.Layout_Configuravel.Enum_Formato.Folha_A4, CType(ComboBox_Formato.SelectedItem, Enum_Combo).Valor),
                                     If(ComboBox_Orientacao.SelectedItem Is Nothing, Listas_Campos_Disponiveis.Enum_Orientacao.Normal, CType(ComboBox_Orientacao.SelectedItem, Enum_Combo).Valor),
                                     Tipo_Margem, Valor_Novo, Etiqueta) Then

            If Not Tela_Pai.Nao_Validar Then
                Dim Controle As Control = Nothing

                ' Chooses which margin box the dialog receives as its control argument. A
                ' Tipo_Margem outside these four passes Nothing.
                Select Case Tipo_Margem
                    Case Classe_Layout_Impressao.Tipo_Margem.Margem_Direita
                        Controle = TextBox_Margem_Direita
                    Case Classe_Layout_Impressao.Tipo_Margem.Margem_Esquerda
                        Controle = TextBox_Margem_Esquerda
                    Case Classe_Layout_Impressao.Tipo_Margem.Margem_Inferior
                        Controle = TextBox_Margem_Inferior
                    Case Classe_Layout_Impressao.Tipo_Margem.Margem_Superior
                        Controle = TextBox_Margem_Superior
                End Select

                Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Atenção", "Existem campos fora da área disponível para o redimensionamento.",
                               Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Controle, Nothing, "", TextAlignment.Center, False, True, False)

                ' Written only when the warning is shown. With Nao_Validar True, the margin change
                ' goes ahead even though items end outside the page.
                Cancelar = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the grid size and label size on Linha to match the selected format, orientation and
    ''' label model, and enables or disables the orientation combo. It is called by the selection
    ''' handlers after a passing check and by every size or margin input.
    ''' </summary>
    Private Sub Altera_Tamanho_Grade()
        ' Does nothing while the parent is loading, so values being filled in are not overwritten
        ' by partial combo states.
        If Tela_Pai.Carregando Then Exit Sub

        Dim Margem_Direita_Esquerda As Integer = 0
        Dim Margem_Superior_Inferior As Integer = 0

        If Tela_Pai.Controlador_Layout.Linha IsNot Nothing Then
            With Tela_Pai.Controlador_Layout.Linha
                Margem_Direita_Esquerda = .Margem_Esquerda + .Margem_Direita
                Margem_Superior_Inferior = .Margem_Superior + .Margem_Inferior
            End With
        End If

        Dim Informacoes_Etiqueta As Informacoes_Etiquetas

        If ComboBox_Formato.SelectedItem IsNot Nothing Then
            ' An imported layout keeps its own sizes. This exit, like all the work below, happens
            ' only when a format is selected.
            If Tela_Pai.Importou_Layout Then
                Exit Sub
            End If

            ' The A4 grid is 297 by 210 in the same units that Valida_Campos_Fora_Pagina compares
            ' against.
            If DirectCast(ComboBox_Formato.SelectedItem, Enum_Combo).Codigo = Ex_Enumeradores.Ler_Codigo(Enumerador.Layout_Configuravel.Enum_Formato.Folha_A4) Then
                '------------------------------------------------------------------------
                ' Altura = 29,7 Largura = 21
                '------------------------------------------------------------------------
                ComboBox_Orientacao.IsEnabled = True

                ' With no orientation yet, selecting the first item raises
                ' ComboBox_Orientacao_SelectionChanged. Depending on its check, that handler may
                ' call back into this method to apply the sizes. This pass sets no sizes.
                If ComboBox_Orientacao.SelectedItem Is Nothing Then
                    ComboBox_Orientacao.SelectedIndex = 0
                Else
                    If DirectCast(ComboBox_Orientacao.SelectedItem, Enum_Combo).Codigo = Ex_Enumeradores.Ler_Codigo(Listas_Campos_Disponiveis.Enum_Orientacao.Deitado) Then
                        ' Deitado swaps the sides, giving a grid 210 high and 297 wide. A stored
                        ' label size is then capped to fit, so an Etiqueta_Altura of 250 becomes
                        ' 210.
                        Tela_Pai.Controlador_Layout.Linha.Altura_Grid = 210
                        Tela_Pai.Controlador_Layout.Linha.Largura_Grid = 297

                        If Tela_Pai.Controlador_Layout.Linha.Etiqueta_Altura > 210 Then
                            Tela_Pai.Controlador_Layout.Linha.Etiqueta_Altura = 210
                        End If

                        If Tela_Pai.Controlador_Layout.Linha.Etiqueta_Largura > 297 Then
                            Tela_Pai.Controlador_Layout.Linha.Etiqueta_Largura = 297
                        End If
                    Else
                        Tela_Pai.Controlador_Layout.Linha.Altura_Grid = 297
                        Tela_Pai.Controlador_Layout.Linha.Largura_Grid = 210

                        If Tela_Pai.Controlador_Layout.Linha.Etiqueta_Altura > 297 Then
                            Tela_Pai.Controlador_Layout.Linha.Etiqueta_Altura = 297
                        End If

                        If Tela_Pai.Controlador_Layout.Linha.Etiqueta_Largura > 210 Then
                            Tela_Pai.Controlador_Layout.Linha.Etiqueta_Largura = 210
                        End If
                    End If
                End If
            ElseIf DirectCast(ComboBox_Formato.SelectedItem, Enum_Combo).Codigo = Ex_Enumeradores.Ler_Codigo(Enumerador.Layout_Configuravel.Enum_Formato.Oficio_215_x_350_mm) Then
                '------------------------------------------------------------------------
                ' Altura = 28 Largura = 21.6
                '------------------------------------------------------------------------
                ComboBox_Orientacao.IsEnabled = True

                ' Oficio follows the same rules as A4 with a 280 by 216 page, including the
                ' first-orientation selection and the swap for Deitado.
                If ComboBox_Orientacao.SelectedItem Is Nothing Then
                    ComboBox_Orientacao.SelectedIndex = 0
                Else
                    If DirectCast(ComboBox_Orientacao.SelectedItem, Enum_Combo).Codigo = Ex_Enumeradores.Ler_Codigo(Listas_Campos_Disponiveis.Enum_Orientacao.Deitado) Then
                        Tela_Pai.Controlador_Layout.Linha.Altura_Grid = 216
                        Tela_Pai.Controlador_Layout.Linha.Largura_Grid = 280

                        If Tela_Pai.Controlador_Layout.Linha.Etiqueta_Altura > 216 Then
                            Tela_Pai.Controlador_Layout.Linha.Etiqueta_Altura = 216
                        End If

                        If Tela_Pai.Controlador_Layout.Linha.Etiqueta_Largura > 280 Then
                            Tela_Pai.Controlador_Layout.Linha.Etiqueta_Largura = 280
                        End If
                    Else
                        Tela_Pai.Controlador_Layout.Linha.Altura_Grid = 280
                        Tela_Pai.Controlador_Layout.Linha.Largura_Grid = 216

                        If Tela_Pai.Controlador_Layout.Linha.Etiqueta_Altura > 280 Then
                            Tela_Pai.Controlador_Layout.Linha.Etiqueta_Altura = 280
                        End If

                        If Tela_Pai.Controlador_Layout.Linha.Etiqueta_Largura > 216 Then
                            Tela_Pai.Controlador_Layout.Linha.Etiqueta_Largura = 216
                        End If
                    End If
                End If
            ElseIf DirectCast(ComboBox_Formato.SelectedItem, Enum_Combo).Codigo = Ex_Enumeradores.Ler_Codigo(Enumerador.Layout_Configuravel.Enum_Formato.Zebra) Then
                ' With no model selected, the first one is chosen. That raises
                ' ComboBox_Etiqueta_SelectionChanged, which may call back here. This pass copies
                ' no sizes.
                If ComboBox_Etiqueta.SelectedItem Is Nothing Then
                    ComboBox_Etiqueta.SelectedIndex = 0
                Else
                    Informacoes_Etiqueta = DirectCast(ComboBox_Etiqueta.SelectedItem, Informacoes_Etiquetas)

                    ' A standard model sets both the grid size and the stored label size to its
                    ' own dimensions. The model with Codigo 999 keeps whatever height and width
                    ' Linha already holds.
                    If Informacoes_Etiqueta.Codigo <> 999 Then
                        Tela_Pai.Controlador_Layout.Linha.Altura_Grid = Informacoes_Etiqueta.Altura
                        Tela_Pai.Controlador_Layout.Linha.Largura_Grid = Informacoes_Etiqueta.Largura

                        Tela_Pai.Controlador_Layout.Linha.Etiqueta_Altura = Informacoes_Etiqueta.Altura
                        Tela_Pai.Controlador_Layout.Linha.Etiqueta_Largura = Informacoes_Etiqueta.Largura
                    End If
                End If

                ' For Zebra the top, bottom and right margins are forced to 0 on every call,
                ' whatever the text boxes hold, while the left margin is kept. This also means the
                ' right and bottom terms in Valida_Campos_Fora_Pagina become 0.
                Tela_Pai.Controlador_Layout.Linha.Margem_Superior = 0
                Tela_Pai.Controlador_Layout.Linha.Margem_Inferior = 0
                Tela_Pai.Controlador_Layout.Linha.Margem_Direita = 0
            Else
                ' Any other format, for example Etiqueta, disables the orientation combo and
                ' leaves the grid and label sizes as they are.
                ComboBox_Orientacao.IsEnabled = False
            End If
        End If
    End Sub

#End Region

End Class
