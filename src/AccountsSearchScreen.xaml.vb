' Drives a WPF search screen for receivable accounts. The search button validates the filter
' inputs and, only when every check passes, records the search type and shows a circular wait
' screen with RunSearch as its callback. Validation stops at the first problem: it sets an error
' message on the control at fault and shows a small modal dialog that is given that control, so
' the user corrects one field at a time. Other handlers show overlay screens for booklets, cheques
' and a help popup, over either the parent root grid or this screen's own root. The magnifier
' handlers pass lookups to detail objects held by the controller's search filter, so the screen
' and those lookups share that filter state.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classes

Partial Public Class AccountsSearchScreen
    Inherits UserControl

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on _Config_Fechou_Tela can receive this screen's
    ''' Fechou_Tela event. The handler reads the screen's header text, so this field must be set
    ''' before that event fires.
    ''' </summary>
    Private WithEvents _Tela_Configuracoes As ReceivableAccountSearchSettingsScreen


#Region "Processamento Tela"

    ''' <summary>
    ''' Runs the checks in a fixed order: branch, supplier and bank fields, then each visible option
    ''' checkbox row, then the situation and account-type selections. The first failure shows a
    ''' dialog and returns, so the search starts only after every check passes.
    ''' </summary>
    Public Sub B_Buscar_Contas_Rec_Busca_Click()
        Dim Lista_Opcoes_Gerais As List(Of CheckBox)
        Dim Lista_Geral As List(Of CheckBox)
        Dim Msg_Erro As String
        Dim Detalhe_Anterior As JaltaRioControls.JaltaRioDatePicker

        ' Requerido on the control decides whether an empty branch counts as an error. The dialog
        ' is given Filial_Busca so the user is taken back to it.
        If Filial_Busca.Requerido = True Then
            If Filial_Busca.Text = "" Then
                Filial_Busca.Mensagem_Erro = "O campo 'Filial' deve ser preenchido."
                S9_Funcoes.Dialogo.Exibir(Tela_Raiz_Contas_Rec_Busca, Tela_Em_Si_Contas_Rec_Busca, "Atenção", Filial_Busca.Mensagem_Erro, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,
                                         Nothing, Filial_Busca, Nothing, "", TextAlignment.Center, False, False, False)
                Exit Sub
            End If
        End If

        If Fornecedor_Custodia_Busca.Requerido = True Then
            If Fornecedor_Custodia_Busca.Text = "" Then
                Fornecedor_Custodia_Busca.Mensagem_Erro = "O campo 'Por Fornecedor' deve ser preenchido."
                S9_Funcoes.Dialogo.Exibir(Tela_Raiz_Contas_Rec_Busca, Tela_Em_Si_Contas_Rec_Busca, "Atenção", Fornecedor_Custodia_Busca.Mensagem_Erro, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,
                                         Nothing, Fornecedor_Custodia_Busca, Nothing, "", TextAlignment.Center, False, False, False)
                Exit Sub
            End If
        End If

        ' Unlike the two fields above, whether the bank is required comes from the controller's
        ' filter, not from the control itself.
        If Controlador.Pesquisa_Filtro.Por_Banco_Obrigatorio = True Then
            If Banco_Busca.Text = "" Then
                Banco_Busca.Mensagem_Erro = "O campo 'Por Banco' deve ser preenchido."
                S9_Funcoes.Dialogo.Exibir(Tela_Raiz_Contas_Rec_Busca, Tela_Em_Si_Contas_Rec_Busca, "Atenção", Banco_Busca.Mensagem_Erro, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,
                                         Nothing, Banco_Busca, Nothing, "", TextAlignment.Center, False, False, False)
                Exit Sub
            End If
        End If


        ' Collects the visible checkboxes from both grids, each list sorted by grid row. The
        ' general-options grid comes first, so its rows are validated before those of Grid_Geral.
        ' Visibility is tested here but IsChecked is not.
        Lista_Opcoes_Gerais = (From ch As CheckBox In JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Children(Grid_Opcoes_Gerais, GetType(CheckBox), Nothing)
                               Where ch.Visibility = Visibility.Visible
                               Order By Grid.GetRow(ch)).ToList

        Lista_Geral = (From ch As CheckBox In JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Children(Grid_Geral, GetType(CheckBox), Nothing)
                       Where ch.Visibility = Visibility.Visible
                       Order By Grid.GetRow(ch)).ToList

        Lista_Opcoes_Gerais.AddRange(Lista_Geral.ToList)

        For Each Btn In Lista_Opcoes_Gerais

            If Btn.Parent Is Nothing Then Continue For

            ' Grid.GetRow and Grid.GetColumn only make sense for a checkbox placed directly in a
            ' Grid, so any other checkbox is skipped.
            If Not TypeOf Btn.Parent Is Grid Then Continue For


            ' Finds the input for this checkbox: any control in the same row one column to the
            ' right, or a date picker three columns to the right. Sorting by column puts the +1
            ' control first. For a checkbox in column 0, a picker in column 1 becomes Ctrl and a
            ' picker in column 3 becomes the second date.
            Dim Itens = (From Filho As Control In JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Children(Btn.Parent, GetType(Control), Nothing)
                         Where (Grid.GetColumn(Filho) = Grid.GetColumn(Btn) + 1 OrElse TypeOf Filho Is JaltaRioControls.JaltaRioDatePicker AndAlso Grid.GetColumn(Filho) = Grid.GetColumn(Btn) + 3) AndAlso Grid.GetRow(Filho) = Grid.GetRow(Btn)
                         Order By Grid.GetColumn(Filho)).ToList

            ' Builds the message from the checkbox caption with "Por " removed. A caption of "Por
            ' Banco" gives "O campo 'Banco' deve ser preenchido.".
            Msg_Erro = "O campo '" & Replace(Btn.Content, "Por ", "") & "' deve ser preenchido."
            Dim Ctrl As Control = Itens.FirstOrDefault


            ' A disabled input first opens the Expandir panel and is then checked again. If it is
            ' still disabled, the row is not validated at all.
            If Ctrl.IsEnabled = False Then
                If Expandir.IsExpanded = False Then
                    Expandir.IsExpanded = True
                End If
                If Ctrl.IsEnabled = False Then Continue For
            End If

            If TypeOf Ctrl Is JaltaRioControls.JaltaRioTextBoxNumerico Then
                ' A numeric field counts as empty when its value is zero, so zero is rejected as a
                ' filter value.
                If DirectCast(Ctrl, JaltaRioControls.JaltaRioTextBoxNumerico).Valor = 0 Then
                    DirectCast(Ctrl, JaltaRioControls.JaltaRioTextBoxNumerico).Mensagem_Erro = Msg_Erro
                    S9_Funcoes.Dialogo.Exibir(Tela_Raiz_Contas_Rec_Busca, Tela_Em_Si_Contas_Rec_Busca, "Atenção", Msg_Erro, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,
                                         Nothing, Ctrl, Nothing, "", TextAlignment.Center, False, True, False)
                    Exit Sub
                End If
            ElseIf TypeOf Ctrl Is JaltaRioControls.JaltaRioDatePicker Then
                Detalhe_Anterior = Nothing

                ' When the row holds two pickers, the second one (at the higher column) is treated
                ' as the end of a date range. With only one picker, only the start date is
                ' checked.
                If Itens.Count > 1 Then
                    If TypeOf Itens.ElementAtOrDefault(1) Is JaltaRioControls.JaltaRioDatePicker Then
                        Detalhe_Anterior = Itens.ElementAtOrDefault(1)
                    End If
                End If

                If DirectCast(Ctrl, JaltaRioControls.JaltaRioDatePicker).Data_Selecionada Is Nothing Then
                    Msg_Erro = "O campo 'Data Inicial' deve ser preenchido."
                    DirectCast(Ctrl, JaltaRioControls.JaltaRioTextBox).Mensagem_Erro = Msg_Erro
                    S9_Funcoes.Dialogo.Exibir(Tela_Raiz_Contas_Rec_Busca, Tela_Em_Si_Contas_Rec_Busca, "Atenção", Msg_Erro, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,
                                          Nothing, Ctrl, Nothing, "", TextAlignment.Center, False, True, False)
                    Exit Sub
                End If


                If Detalhe_Anterior IsNot Nothing Then

                    If Detalhe_Anterior.Data_Selecionada Is Nothing Then
                        Msg_Erro = "O campo 'Data Final' deve ser preenchido."
                        DirectCast(Detalhe_Anterior, JaltaRioControls.JaltaRioTextBox).Mensagem_Erro = Msg_Erro
                        S9_Funcoes.Dialogo.Exibir(Tela_Raiz_Contas_Rec_Busca, Tela_Em_Si_Contas_Rec_Busca, "Atenção", Msg_Erro, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,
                                          Nothing, Detalhe_Anterior, Nothing, "", TextAlignment.Center, False, True, False)
                        Exit Sub
                    End If
                End If

                ' The dates are compared only when both are set, and the error is reported on the
                ' start picker. For example, a start on the 10th and an end on the 5th of the same
                ' month fails, while equal dates pass.
                If Detalhe_Anterior IsNot Nothing AndAlso
                   Detalhe_Anterior.Data_Selecionada IsNot Nothing AndAlso
                   DirectCast(Ctrl, JaltaRioControls.JaltaRioDatePicker).Data_Selecionada IsNot Nothing AndAlso
                    Detalhe_Anterior.Data_Selecionada < DirectCast(Ctrl, JaltaRioControls.JaltaRioDatePicker).Data_Selecionada Then

                    Msg_Erro = "O campo 'Data Inicial' não pode ser superior ao campo 'Data Final'. Favor corrigir."
                    DirectCast(Ctrl, JaltaRioControls.JaltaRioTextBox).Mensagem_Erro = Msg_Erro
                    S9_Funcoes.Dialogo.Exibir(Tela_Raiz_Contas_Rec_Busca, Tela_Em_Si_Contas_Rec_Busca, "Atenção", Msg_Erro, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,
                                          Nothing, Ctrl, Nothing, "", TextAlignment.Center, False, True, False)
                    Exit Sub
                End If
            ElseIf TypeOf Ctrl Is JaltaRioControls.JaltaRioComboBox Then

                ' A combo passes only when it has both a selected value and non-empty text. If
                ' either is missing, control falls through to the error below.
                If Not DirectCast(Ctrl, JaltaRioControls.JaltaRioComboBox).SelectedValue Is Nothing AndAlso DirectCast(Ctrl, JaltaRioControls.JaltaRioComboBox).Text <> "" Then Continue For

                DirectCast(Ctrl, JaltaRioControls.JaltaRioComboBox).Mensagem_Erro = Msg_Erro
                S9_Funcoes.Dialogo.Exibir(Tela_Raiz_Contas_Rec_Busca, Tela_Em_Si_Contas_Rec_Busca, "Atenção", Msg_Erro, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,
                                         Nothing, Ctrl, Nothing, "", TextAlignment.Center, False, True, False)
                Exit Sub
            Else
                ' Plain text boxes fail on empty text. A control of any type not tested in this
                ' chain is not checked.
                If TypeOf Ctrl Is JaltaRioControls.JaltaRioTextBox Then
                    If DirectCast(Ctrl, JaltaRioControls.JaltaRioTextBox).Text = "" Then
                        DirectCast(Ctrl, JaltaRioControls.JaltaRioTextBox).Mensagem_Erro = Msg_Erro
                        S9_Funcoes.Dialogo.Exibir(Tela_Raiz_Contas_Rec_Busca, Tela_Em_Si_Contas_Rec_Busca, "Atenção", Msg_Erro, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,
                                        Nothing, Ctrl, Nothing, "", TextAlignment.Center, False, True, False)
                        Exit Sub
                    End If
                End If
            End If
        Next

        ' These two checks read the controller's filter rather than screen controls. Each dialog
        ' is given a focus callback instead of a control.
        If Not Controlador.Pesquisa_Filtro.Existe_Situacao_Marcada Then
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz_Contas_Rec_Busca, Tela_Em_Si_Contas_Rec_Busca, "Atenção", "Ao menos uma Situação deve ser selecionada.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,
                                        Nothing, Nothing, AddressOf FocusSearchButton, "", TextAlignment.Center, False, True, False)
        ElseIf Not Controlador.Pesquisa_Filtro.Existe_Tipo_Conta_Marcado Then
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz_Contas_Rec_Busca, Tela_Em_Si_Contas_Rec_Busca, "Atenção", "Ao menos um dos tipos de conta deve ser selecionado.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,
                                         Nothing, Nothing, AddressOf FocusSearchButtonAlt, "", TextAlignment.Center, False, True, False)
        Else
            ' A new wait indicator is created for each search. Tipo_Pesquisa is set before the
            ' indicator is shown, so RunSearch, passed as its callback, works with the
            ' receivable-accounts type.
            _Espera_Circular = New S9_Funcoes.Espera_Circular

            Controlador.Tipo_Pesquisa = Tipos_Pesquisa_Financeiro.Contas_Receber

            S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_Espera_Circular, _Tela_Raiz_Pai, Tela_Em_Si_Contas_Rec_Busca, False, 100, 0, True, AddressOf RunSearch, Nothing, False, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The layout is rebuilt only when changes were saved, but the edit is logged with the settings
    ''' header text in both cases. The settings screen is hidden last, and its callback moves the
    ''' focus.
    ''' </summary>
    Private Sub _Config_Fechou_Tela(Gravou_Alteracao As Boolean) Handles _Tela_Configuracoes.Fechou_Tela
        If Gravou_Alteracao = True Then
            Organiza_Tela()
        End If

        S9_Classe_Dados.Util.Log.Log.Escrever_Log_Busca_Financeiro(S9_Classe_Dados.Util.Log.Enum.Modulo.Contas_Receber_Busca, _Tela_Configuracoes.Cab_Nome_Contas_Rec_Busca_Config.Text, S9_Classe_Dados.Util.Log.Enum.Acao_BASICO.Editar)

        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(_Tela_Configuracoes, 300, 0, True, AddressOf FocusInstallmentGroupAlt, False, Nothing)
    End Sub

#End Region

#Region "Pesquisa Carnês"

    Private Sub B_Carne_Click(sender As Object, e As RoutedEventArgs) Handles B_Carne.Click

        ' The booklet search covers the parent root when one exists, and this screen's own root
        ' otherwise. Each branch passes its own focus callback.
        If Not _Tela_Raiz_Pai Is Nothing Then
            S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_Pesquisa_Carne, _Tela_Raiz_Pai, Tela_Em_Si_Contas_Rec_Busca, True, 300, 0, True, AddressOf FocusCarneNumber, Nothing, True, Nothing)
        Else
            S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_Pesquisa_Carne, Tela_Raiz_Contas_Rec_Busca, Tela_Em_Si_Contas_Rec_Busca, True, 300, 0, True, AddressOf FocusCarneNumberAlt, Nothing, True, Nothing)
        End If
    End Sub


#End Region

#Region "Processamento Cheques"

    Private Sub B_Cheque_Click()
        Dim Tela_Principal As Grid = Tela_Raiz_Contas_Rec_Busca
        Dim Alvo As UIElement

        ' Uses the same root choice as the booklet search, made by replacing a default of this
        ' screen's own root.
        If Not _Tela_Raiz_Pai Is Nothing Then
            Tela_Principal = _Tela_Raiz_Pai
        End If

        Alvo = _Pesquisa_Cheques.Numero

        ' When Corporate Plus is not enabled, focus goes to the cancel button instead of the
        ' number field. The lambda reads Alvo when it runs, so it sees this choice.
        If S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate_Plus = False Then
            Alvo = _Pesquisa_Cheques.B_Cancelar
        End If


        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_Pesquisa_Cheques, Tela_Principal, Tela_Em_Si_Contas_Rec_Busca, True, 300, 0, True, Sub() Alvo.Focus(), Nothing, True, Nothing)
    End Sub

#End Region

#Region "Funções Diversas"

    Private Sub B_Ajuda_Somente_Renegociados_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Somente_Renegociados.MouseDown
        ' A new popup is created only when none exists or the last one is closed. Repeated clicks
        ' while it is open therefore do not stack popups.
        If RenegotiatedOnlyHelp Is Nothing OrElse RenegotiatedOnlyHelp.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            RenegotiatedOnlyHelp = New Ajuda_Somente_Renegociados
            RenegotiatedOnlyHelp.Mostrar(Me, B_Ajuda_Somente_Renegociados)
        End If
    End Sub

#End Region

#Region "Lupas"

    ''' <summary>
    ''' Each magnifier hands the lookup to a detail object on the controller's filter, targeting its
    ''' own field and starting from that field's current text. This one also filters out inactive
    ''' card administrators.
    ''' </summary>
    Private Sub Adm_Cartao_Busca_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Adm_Cartao_Busca.Clicou_Lupa

        Controlador.Pesquisa_Filtro.Detalhe_Adm_Cartao.Selecionar(Tela_Raiz_Contas_Rec_Busca, Tela_Em_Si_Contas_Rec_Busca, "Cartões - Busca", Adm_Cartao_Busca, Filtro_Inicial:=Function(F As S9_Classe_Dados.Administradoras_Cartao) Not F.Inativo,
                                                                  Valor_Inicial_Busca:=Adm_Cartao_Busca.Text, Top_Preenchimento_Automatico:=True)

    End Sub

    ''' <summary>
    ''' Follows the same pattern as above, but no initial filter is passed.
    ''' </summary>
    Private Sub Bandeira_Busca_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Bandeira_Busca.Clicou_Lupa

        Controlador.Pesquisa_Filtro.Detalhe_Bandeira.Selecionar(Tela_Raiz_Contas_Rec_Busca, Tela_Em_Si_Contas_Rec_Busca, "Bandeiras - Busca", Bandeira_Busca,
                                                                Valor_Inicial_Busca:=Bandeira_Busca.Text, Top_Preenchimento_Automatico:=True)

    End Sub

    Private Sub Conta_Bancaria_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Conta_Bancaria.Clicou_Lupa


        Controlador.Pesquisa_Filtro.Detalhe_Conta_Bancaria.Selecionar(Tela_Raiz_Contas_Rec_Busca, Tela_Em_Si_Contas_Rec_Busca, "Conta Bancária - Busca", Conta_Bancaria,
                                                            Valor_Inicial_Busca:=Conta_Bancaria.Text, Top_Preenchimento_Automatico:=True)

    End Sub

    Private Sub Plano_Contas_Busca_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Plano_Contas_Busca.Clicou_Lupa

        Controlador.Pesquisa_Filtro.Detalhe_Plano_Contas.Selecionar(Tela_Raiz_Contas_Rec_Busca, Tela_Em_Si_Contas_Rec_Busca, "Planos de Contas Nível 3 - Busca", Plano_Contas_Busca,
                                                            Valor_Inicial_Busca:=Plano_Contas_Busca.Text, Top_Preenchimento_Automatico:=True)


    End Sub

    Private Sub Centro_Custos_Busca_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Centro_Custos_Busca.Clicou_Lupa

        Controlador.Pesquisa_Filtro.Detalhe_Centro_Custos.Selecionar(Tela_Raiz_Contas_Rec_Busca, Tela_Em_Si_Contas_Rec_Busca, "Centros de Custos - Busca", Centro_Custos_Busca,
                                                    Valor_Inicial_Busca:=Centro_Custos_Busca.Text, Top_Preenchimento_Automatico:=True)
    End Sub

#End Region


End Class
