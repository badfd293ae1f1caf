' Lets the user pick a field, fixed text, image, border or rectangle and drag it onto the print
' layout grid. Each drag carries a payload built by JaltaRioLayoutConfiguravel's Prepara_*
' methods. All shared state lives on the parent screen through Tela_Pai, mainly
' Controlador_Layout.Opcoes, so Tela_Pai must be set before any handler runs. Focus, selection and
' file handlers clear the detail text and image preview, then call
' Troca_Visibilidade_Campos_Inserir with the kind of item about to be inserted. The MouseMove
' handlers then read the current selection and style options and start a Move drag.
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Utilitarios_Dados
Imports S9_Funcoes
Imports S9_Ambiente.Ambiente
Imports System.IO
Imports S9_Classes
Imports S9_Classe_Dados.JaltaRio_Enumeradores

Public Class PrintLayoutView
#Region "Propriedades"

    ''' <summary>
    ''' Parent screen that holds the layout controller, the type combo and the grid; every handler
    ''' here uses it without a null check.
    ''' </summary>
    Public Property Tela_Pai As PrintLayoutScreen

    ''' <summary>
    ''' Kept between clicks so a click while the popup is still open does not create a second one.
    ''' </summary>
    Private evm As UC_Ajuda_Campos

    Private Sub B_Ajuda_Campos_MouseUp(sender As Object, e As RoutedEventArgs) Handles B_Ajuda_Campos.MouseUp
        ' A new popup is built only when none exists yet or the last one reports Fechado;
        ' otherwise the click does nothing.
        If evm Is Nothing OrElse evm.Situacao = JaltaRioPopup_Situacao.Fechado Then
            evm = New UC_Ajuda_Campos

            evm.Mostrar(Me, B_Ajuda_Campos)
        End If
    End Sub

    Private Sub ComboBox_Campos_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBox_Campos.SelectionChanged

        Textblock_Detalhes.Text = ""

        ' When either combo is empty, the selected field list in Opcoes is cleared so no stale
        ' list stays active.
        If Tela_Pai.ComboBox_Tipo_Layout.SelectedItem Is Nothing Or ComboBox_Campos.SelectedItem Is Nothing Then

            Tela_Pai.Controlador_Layout.Opcoes.Lista_Campos_Selecionada = Nothing

            Exit Sub

        End If

        ' The fields combo is expected to hold Enum_Combo items; its Nome, with the layout type
        ' Codigo, picks the field list to show.
        Dim _combo As Enum_Combo = ComboBox_Campos.SelectedItem

        Tela_Pai.Controlador_Layout.Altera_Lista_Selecionada(Tela_Pai.ComboBox_Tipo_Layout.SelectedItem.Codigo, _combo.Nome)

    End Sub

    Private Sub TextBlock_Arrastavel_MouseMove(sender As Object, e As MouseEventArgs) Handles TextBlock_Arrastavel.MouseMove

        Try

            If e.LeftButton = MouseButtonState.Pressed And Tela_Pai.Controlador_Layout.Opcoes.Campo_Selecionado IsNot Nothing Then

                ' With Radio_Borda checked the drag carries a plain rectangle instead of the
                ' selected field and skips all field handling below.
                If Radio_Borda.IsChecked Then

                    DragDrop.DoDragDrop(TextBlock_Arrastavel, JaltaRioLayoutConfiguravel.Prepara_Retangulo, DragDropEffects.Move)

                    Exit Sub

                End If

                Dim _c_copiado As Classe_Item_Layout = Tela_Pai.Controlador_Layout.Opcoes.Campo_Selecionado

                ' The dot-matrix font name is passed only in dot-matrix format; otherwise an empty
                ' string is sent.
                Dim _fonte_matricial As String = If(Tela_Pai.Controlador_Layout.Opcoes.Formato_Matricial, Tela_Pai.Controlador_Layout.Opcoes.Fonte_Selecionada_Matricial, "")

                ' Both sizes are captured so they can be swapped for rotation. With Orientacao 90,
                ' Altura 5 and Largura 40, the second Prepara_Classe argument gets 5 and the tenth
                ' gets 40. With 0 or 180 they get 40 and 5.
                Dim _altura As Integer = _c_copiado.Altura
                Dim _largura As Integer = _c_copiado.Largura

                'Em etiquetas caso estejam modificadas, as alturas/larguras só irão ser possíveis de alterações dentro daquele campo não o layout original
                If Not String.IsNullOrEmpty(Tela_Pai.Controlador_Layout.Linha.Modelo_Etiqueta) Then

                    ' The original-layout check runs only when all of these hold: a label model is
                    ' set, the line is not Padrao, Formato_Folha is "T" and the Shop version is
                    ' running.
                    If Not Tela_Pai.Controlador_Layout.Linha.Padrao Then

                        If Tela_Pai.Controlador_Layout.Linha.Formato_Folha = "T" Then

                            'Se a etiqueta não for padrão deve-se validar se os tamanhos do campo ao ser adicionado condiz com a respectiva opção do layout original para evitar erros
                            If Sistema.Instancia.Versao_ACP_Rodando = Versao_Shop.Shop Then

                                Tela_Pai.Controlador_Layout.Validar_Campo_Layout_Original(_c_copiado, Tela_Pai.Controlador_Layout.Linha.Modelo_Etiqueta)

                            End If

                        End If

                    End If

                End If

                'Se altura for igual a: 0 (Sem rotação) ou 180 (Inverso) não muda as medidas
                DragDrop.DoDragDrop(TextBlock_Arrastavel, JaltaRioLayoutConfiguravel.Prepara_Classe(_c_copiado.Campo_Nome,
                                                    If(_c_copiado.Orientacao <> 0 AndAlso _c_copiado.Orientacao <> 180, _altura, _largura),
                                                    _c_copiado.Grupo_Layout, _c_copiado.Cor, Nothing, Check_Negrito.IsChecked, Check_Italico.IsChecked, Tela_Pai.Controlador_Layout.Opcoes.Tamanho_Fonte_Selecionada,
                                                    If(Not Tela_Pai.Controlador_Layout.Opcoes.Formato_Matricial, Tela_Pai.Controlador_Layout.Opcoes.Fonte_Selecionada, "Courier New"),
                                                    If(_c_copiado.Orientacao <> 0 AndAlso _c_copiado.Orientacao <> 180, _largura, _altura), Nothing, _c_copiado.Tabela_Banco, _c_copiado.Campo_Banco,
                                                    Tela_Pai.Grid_Layout.Layout_Fixo, _c_copiado.Orientacao, _c_copiado.Cor_Fonte, _c_copiado.Cor_Fonte_Invertida, _fonte_matricial), DragDropEffects.Move)

            End If

        Catch ex As Exception

            ' Any exception in this handler, including one raised by the layout validation, is
            ' shown in a medium modal dialog, and no drag is started.
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Médio, Nothing, Nothing)

        End Try

    End Sub

    ''' <summary>
    ''' Picks the payload from Campo_Selecionado.Tipo_Campo: repeat border, totals border, or
    ''' otherwise a rectangle. The drag source is TextBlock_Arrastavel in every case.
    ''' </summary>
    Private Sub Retangulo_Arrastavel_MouseMove(sender As Object, e As MouseEventArgs) Handles Retangulo_Arrastavel.MouseMove

        If e.LeftButton = MouseButtonState.Pressed Then

            If Tela_Pai.Controlador_Layout.Opcoes.Campo_Selecionado.Tipo_Campo = Ex_Enumeradores.Ler_Codigo(Classe_Layout_Impressao.Tipos_Campo.Borda_Repeticao) Then

                DragDrop.DoDragDrop(TextBlock_Arrastavel, JaltaRioLayoutConfiguravel.Prepara_Borda_Repeticao, DragDropEffects.Move)

            ElseIf Tela_Pai.Controlador_Layout.Opcoes.Campo_Selecionado.Tipo_Campo = Ex_Enumeradores.Ler_Codigo(Classe_Layout_Impressao.Tipos_Campo.Borda_Totalizadora) Then

                DragDrop.DoDragDrop(TextBlock_Arrastavel, JaltaRioLayoutConfiguravel.Prepara_Borda_Totalizadora, DragDropEffects.Move)

            Else

                ' A field of type Retangulo makes the rectangle with argument 0; any other
                ' remaining type uses 5.
                DragDrop.DoDragDrop(TextBlock_Arrastavel, JaltaRioLayoutConfiguravel.Prepara_Retangulo(If(Tela_Pai.Controlador_Layout.Opcoes.Campo_Selecionado.Tipo_Campo = Ex_Enumeradores.Ler_Codigo(Classe_Layout_Impressao.Tipos_Campo.Retangulo), 0, 5)), DragDropEffects.Move)

            End If

        End If

    End Sub

    Private Sub TextBlock_Arrasta_Texto_Fixo_MouseMove(sender As Object, e As MouseEventArgs) Handles TextBlock_Arrasta_Texto_Fixo.MouseMove

        ' Updated on every mouse move, even with no button pressed; the text "Total" gives "Este
        ' campo tem tamanho 5."
        Textblock_Detalhes.Text = "Este campo tem tamanho " & TextBlock_Arrasta_Texto_Fixo.Text.Count & "."

        If e.LeftButton = MouseButtonState.Pressed Then

            Dim _fonte_matricial As String = If(Tela_Pai.Controlador_Layout.Opcoes.Formato_Matricial, Tela_Pai.Controlador_Layout.Opcoes.Fonte_Selecionada_Matricial, "")

            ' The text length becomes the width argument. A font size of 0 falls back to 10, and
            ' no selected rotation falls back to 0. Check_Invertido swaps colours: checked gives
            ' an Aqua fill with Black font, unchecked gives a Black fill with Aqua font.
            DragDrop.DoDragDrop(TextBlock_Arrasta_Texto_Fixo, JaltaRioLayoutConfiguravel.Prepara_Classe(TextBlock_Arrasta_Texto_Fixo.Text, TextBlock_Arrasta_Texto_Fixo.Text.Length, "",
                                               If(Check_Invertido.IsChecked, Brushes.Aqua, Brushes.Black), Nothing, Check_Negrito.IsChecked, Check_Italico.IsChecked, If(TextBox_Tamanho_Fonte.Valor = 0, 10,
                                               TextBox_Tamanho_Fonte.Valor), If(Not Tela_Pai.Controlador_Layout.Opcoes.Formato_Matricial, Tela_Pai.Controlador_Layout.Opcoes.Fonte_Selecionada, "Courier New"), 0, 0, "", "",
                                               Tela_Pai.Grid_Layout.Layout_Fixo, If(Combo_Rotacao.SelectedValue IsNot Nothing, Combo_Rotacao.SelectedValue, 0), If(Check_Invertido.IsChecked, Brushes.Black, Brushes.Aqua),
                                               Check_Invertido.IsChecked, _fonte_matricial), DragDropEffects.Move)

        End If

    End Sub

    Private Sub Imagem_Arrastar_MouseMove(sender As Object, e As MouseEventArgs) Handles Imagem_Arrastar.MouseMove

        If e.LeftButton = MouseButtonState.Pressed Then

            ' The image payload is the file path held in TextBlock_Imagem, which the focus and
            ' selection handlers reset to empty.
            DragDrop.DoDragDrop(Imagem_Arrastar, JaltaRioLayoutConfiguravel.Prepara_Imagem(TextBlock_Imagem.Text), DragDropEffects.Move)

        End If

    End Sub

    ''' <summary>
    ''' Focusing the fixed-text box drops any loaded image preview and switches the insert options
    ''' to fixed text.
    ''' </summary>
    Private Sub TextBox_Texto_Fixo_GotFocus(sender As Object, e As RoutedEventArgs) Handles TextBox_Texto_Fixo.GotFocus

        Textblock_Detalhes.Text = ""

        TextBlock_Imagem.Text = ""

        Imagem_Arrastar.Source = Nothing

        Tela_Pai.Controlador_Layout.Troca_Visibilidade_Campos_Inserir(Classe_Layout_Impressao.Tipos_Campo.Texto_Fixo)

    End Sub

    ''' <summary>
    ''' Repeats the focus reset on each typed character, since PreviewTextInput fires before the
    ''' text changes.
    ''' </summary>
    Private Sub TextBox_Texto_Fixo_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles TextBox_Texto_Fixo.PreviewTextInput

        Textblock_Detalhes.Text = ""

        TextBlock_Imagem.Text = ""

        Imagem_Arrastar.Source = Nothing

        Tela_Pai.Controlador_Layout.Troca_Visibilidade_Campos_Inserir(Classe_Layout_Impressao.Tipos_Campo.Texto_Fixo)

    End Sub

    Private Sub ListBox_Campos_Disponiveis_GotFocus(sender As Object, e As RoutedEventArgs) Handles ListBox_Campos_Disponiveis.GotFocus

        ' GotFocus bubbles up from children, so only focus landing on a list item is handled.
        If Not (TypeOf e.OriginalSource Is JaltaRioListBoxItem) Then
            Exit Sub
        End If

        Dim _classe As Classe_Item_Layout = CType(CType(e.OriginalSource, JaltaRioListBoxItem).Content, Classe_Item_Layout)

        If _classe Is Nothing Then
            Exit Sub
        End If

        ' Retangulo fields switch the insert options to rectangle mode; every other type uses Item
        ' mode.
        If _classe.Tipo_Campo = Ex_Enumeradores.Ler_Codigo(Classe_Layout_Impressao.Tipos_Campo.Retangulo) Then

            Tela_Pai.Controlador_Layout.Troca_Visibilidade_Campos_Inserir(Classe_Layout_Impressao.Tipos_Campo.Retangulo)

        Else

            Tela_Pai.Controlador_Layout.Troca_Visibilidade_Campos_Inserir(Classe_Layout_Impressao.Tipos_Campo.Item)

        End If

        TextBlock_Imagem.Text = ""

        Imagem_Arrastar.Source = Nothing

        ' Largura is shown as the maximum size in mm; a field with Largura 30 reads "mínimo de 1 e
        ' máximo de 30 mm".
        Textblock_Detalhes.Text = _classe.Campo_Nome & ": Este campo aceita um mínimo de 1 e máximo de " & _classe.Largura & " mm.
O tamanho pode ser alterado após adicionar o campo na grade."


    End Sub

    Private Sub ListBox_Campos_Disponiveis_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ListBox_Campos_Disponiveis.SelectionChanged

        ' Does the same work as the GotFocus handler, but on selection, and clears the detail text
        ' before the null check passes.
        Dim _classe As Classe_Item_Layout = CType(e.OriginalSource, JaltaRioListBox).SelectedItem

        If _classe Is Nothing Then
            Exit Sub
        End If

        Textblock_Detalhes.Text = ""

        TextBlock_Imagem.Text = ""

        Imagem_Arrastar.Source = Nothing

        If _classe.Tipo_Campo = Ex_Enumeradores.Ler_Codigo(Classe_Layout_Impressao.Tipos_Campo.Retangulo) Then

            Tela_Pai.Controlador_Layout.Troca_Visibilidade_Campos_Inserir(Classe_Layout_Impressao.Tipos_Campo.Retangulo)

        Else

            Tela_Pai.Controlador_Layout.Troca_Visibilidade_Campos_Inserir(Classe_Layout_Impressao.Tipos_Campo.Item)

        End If


        Dim _detalhes As String = _classe.Campo_Nome & ": Este campo aceita um mínimo de 1 e máximo de " & _classe.Largura & " mm.
O tamanho pode ser alterado após adicionar o campo na grade."

        Textblock_Detalhes.Text = _detalhes

    End Sub
    Private Sub Button_Imagem_Click(sender As Object, e As RoutedEventArgs) Handles Button_Imagem.Click

        ' Single-file chooser for JPG, PNG or BMP images, opening at the application start-up path
        ' and rejecting paths or files that do not exist.
        Dim _dialogo As New System.Windows.Forms.OpenFileDialog With
            {
            .InitialDirectory = Sistema.StartUpPath,
            .Multiselect = False,
            .CheckPathExists = True,
            .CheckFileExists = True,
            .Filter = "Arquivo de Imagem (*.JPG, *.PNG, *.BMP)|*.JPG; *.PNG; *.BMP"}


        With _dialogo

            ' Any result other than Cancel continues.
            If .ShowDialog() <> System.Windows.Forms.DialogResult.Cancel Then

                If .FileName <> "" Then

                    Dim _bytearray() As Byte

                    ' This path is what Imagem_Arrastar_MouseMove later hands to Prepara_Imagem.
                    TextBlock_Imagem.Text = .FileName

                    Using _fstr As New FileStream(.FileName, FileMode.Open, FileAccess.Read)

                    ' The buffer is sized to the whole file; Convert.ToInt32 throws
                    ' OverflowException for lengths beyond Int32.MaxValue.
                    ReDim _bytearray(Convert.ToInt32(_fstr.Length) - 1)

                    _fstr.Read(_bytearray, Convert.ToInt32(0), Convert.ToInt32(_fstr.Length))

                    ' The raw bytes are decoded into an ImageSource only for the drag preview; the
                    ' layout receives the path, not these bytes.
                    Dim _imagem_convertida = New ImageSourceConverter().ConvertFrom(_bytearray)

                    _fstr.Close()

                    Textblock_Detalhes.Text = ""

                    Imagem_Arrastar.Source = _imagem_convertida

                    ' Switches the insert options to image mode once the preview is shown.
                    Tela_Pai.Controlador_Layout.Troca_Visibilidade_Campos_Inserir(Classe_Layout_Impressao.Tipos_Campo.Imagem)

                    End Using

                End If

            End If

        End With

    End Sub

#End Region


End Class
