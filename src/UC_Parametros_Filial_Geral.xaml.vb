' Code-behind for a user control whose fields edit the record in Tela_Pai.Controlador.Linha, with
' Tela_Pai being the owning Tela_Parametros_Filial. Key filters keep the code, phone and fax boxes
' to digits, and the code box normalizes its text on losing focus before handing it to the
' parent's Editar. Choosing an address through the postal-code search, or leaving the city or
' state field, fills the record and reruns the IBGE city-code check, which swaps a warning icon
' for an OK icon. Risky checkboxes ask for confirmation first: one uses a blocking modal that can
' cancel the change, and the others use a dialog whose completion event reverts it. Tela_Pai must
' be set before any handler runs, because nearly every handler reaches through it.
Imports S9_Funcoes.Animacoes
Imports S9_Classe_Dados
Imports System.Data.Entity
Imports S9_Utilitarios_Dados
Imports JaltaRio_Funcoes
Imports System.Windows
Imports System.Windows.Threading

Partial Public Class UC_Parametros_Filial_Geral

#Region "Ajuda_Data_Shop_9_Para_Pc_Planilhas_E_Outros"


#End Region

    ''' <summary>
    ''' Declared WithEvents so the search result and close events reach the handlers below; a fresh
    ''' instance replaces it on each magnifier click.
    ''' </summary>
    Private WithEvents _UC_Cep As UC_CEP

    ''' <summary>
    ''' Each dialog is created in a Before_Checked or Before_UnChecked handler, and its answer
    ''' arrives later through Dialogo_Concluido, so the reference must stay in a WithEvents field.
    ''' </summary>
    Private WithEvents _Dialogo_Abrir_Dia As S9_Funcoes.Dialogo
    Private WithEvents _Dialogo_Desmarcar_Outros_Sistemas As S9_Funcoes.Dialogo
    Private WithEvents _Dialogo_CNPJ_Invalido As S9_Funcoes.Dialogo

    Private _Tela_Pai As Tela_Parametros_Filial

    Public Property Tela_Pai As Tela_Parametros_Filial
        Get
            Return _Tela_Pai
        End Get
        Set(ByVal value As Tela_Parametros_Filial)
            _Tela_Pai = value
        End Set
    End Property

    ''' <summary>
    ''' Under the shown client flag, the code box is limited to 4 characters.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        If S9_Ambiente.Ambiente.Clientes.LanreTor_S Then
            Codigo.MaxLength = 4
        End If

    End Sub


    ''' <summary>
    ''' Leaves an empty box alone and turns non-numeric or negative text into "0", so "abc" and "-5"
    ''' both become "0". It then passes the result to the parent's Editar as both the first and
    ''' third argument.
    ''' </summary>
    Private Sub Codigo_LostFocus(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Codigo.LostFocus

        If Codigo.Text = "" Then
            Exit Sub
        End If

        If Not IsNumeric(Codigo.Text) Then
            Codigo.Text = "0"
        End If

        If Val(Codigo.Text) < 0 Then
            Codigo.Text = "0"
        End If

        Dim Codigo_Auxiliar As String = Codigo.Text

        _Tela_Pai.Editar(Codigo_Auxiliar, True, Codigo_Auxiliar, False)

    End Sub

    ''' <summary>
    ''' When the integer-key helper returns an empty string, marking the event handled drops the
    ''' typed character; the phone and fax handlers below follow the same rule.
    ''' </summary>
    Private Sub Codigo_PreviewTextInput(ByVal sender As Object, ByVal e As System.Windows.Input.TextCompositionEventArgs) Handles Codigo.PreviewTextInput
        If S9_Funcoes.Funcoes.Verifica_Tecla_Integer(e.Text, False) = "" Then
            e.Handled = True
        End If
    End Sub

    Private Sub Telefone_PreviewTextInput(ByVal sender As Object, ByVal e As System.Windows.Input.TextCompositionEventArgs) Handles Telefone.PreviewTextInput
        If S9_Funcoes.Funcoes.Verifica_Tecla_Integer(e.Text, False) = "" Then
            e.Handled = True
        End If
    End Sub

    Private Sub Fax_Filial_PreviewTextInput(ByVal sender As Object, ByVal e As System.Windows.Input.TextCompositionEventArgs) Handles Fax_Filial.PreviewTextInput
        If S9_Funcoes.Funcoes.Verifica_Tecla_Integer(e.Text, False) = "" Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Opens the postal-code search over the parent's screens, seeded with the current CEP text.
    ''' </summary>
    Private Sub CEP_Clicou_Lupa(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles CEP.Clicou_Lupa

        _UC_Cep = New UC_CEP()

        _UC_Cep.Exibir_Tela_Cep(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, CEP, CEP.Text)

    End Sub

    ''' <summary>
    ''' Copies the chosen address into the bound record, putting Tipo_Endereco into Endereco, and
    ''' then rechecks the IBGE code because the city and state have just changed.
    ''' </summary>
    Private Sub _UC_Cep_Concluiu_Pesquisa_Cep(ByVal Cep As S9_Classe_Dados.Logradouros_Detalhe) Handles _UC_Cep.Concluiu_Pesquisa_Cep

        Tela_Pai.Controlador.Linha.Endereco = Cep.Tipo_Endereco
        Tela_Pai.Controlador.Linha.Bairro = Cep.Bairro
        Tela_Pai.Controlador.Linha.UF = Cep.Estado
        Tela_Pai.Controlador.Linha.Cidade = Cep.Cidade
        Tela_Pai.Controlador.Linha.CEP = Cep.Cep

        VerificarCodigoIBGE()


    End Sub

    ''' <summary>
    ''' Focus goes back to the CEP field when the search screen closes.
    ''' </summary>
    Private Sub _UC_Cep_Fechou_Tela() Handles _UC_Cep.Fechou_Tela
        CEP.Focus()
    End Sub

    Private _Ajuda_Dias_Abertos As Ajuda_Utilizar_Sistema_Dias_Abertos

    ''' <summary>
    ''' A new help popup is opened only when none exists or the last one is closed, so repeated
    ''' clicks do not stack popups.
    ''' </summary>
    Private Sub B_Ajuda_Utilizar_Sistema_Dias_Abertos_MouseUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Utilizar_Sistema_Dias_Abertos.MouseUp

        If _Ajuda_Dias_Abertos Is Nothing OrElse _Ajuda_Dias_Abertos.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            _Ajuda_Dias_Abertos = New Ajuda_Utilizar_Sistema_Dias_Abertos
            _Ajuda_Dias_Abertos.Mostrar(Me, B_Ajuda_Utilizar_Sistema_Dias_Abertos)
        End If

    End Sub

    ''' <summary>
    ''' The checked state is pushed to the bound source before the dialog opens, so the record
    ''' already holds the new value while the answer is pending.
    ''' </summary>
    Private Sub Utilizar_Sistema_Dias_Abertos_Before_Checked(sender As System.Object, e As JaltaRioControls.Before_Check_UnCheckedEventArgs) Handles Utilizar_Sistema_Dias_Abertos.Before_Checked

        Utilizar_Sistema_Dias_Abertos.GetBindingExpression( _
                            JaltaRioControls.JaltaRioCheckBox.IsCheckedProperty).UpdateSource()

        'aqui, significa que a opção para exibir apenas dias abertos está sendo marcada, logo, deve-se informar se o dia de hoje será aberto.
        _Dialogo_Abrir_Dia = New S9_Funcoes.Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Marcando a opção para utilizar o sistema somente nos dias abertos, o Shop Control abrirá automaticamente o dia de hoje. Deseja prosseguir?", New String() {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrao, Nothing, Utilizar_Sistema_Dias_Abertos)

    End Sub

    ''' <summary>
    ''' Answering "Não" unchecks the box and pushes that back to the source, undoing the earlier
    ''' update. Any other answer asks the controller to open the day for the record.
    ''' </summary>
    Private Sub _Dialogo_Abrir_Dia_Dialogo_Concluido(ByVal Dialogo As S9_Funcoes.Dialogo, ByVal e As S9_Funcoes.Dialogo_Concluido_EventArgs) Handles _Dialogo_Abrir_Dia.Dialogo_Concluido
        If Dialogo.Botao_Selecionado = "Não" Then

            Utilizar_Sistema_Dias_Abertos.IsChecked = False

            Utilizar_Sistema_Dias_Abertos.GetBindingExpression( _
                            JaltaRioControls.JaltaRioCheckBox.IsCheckedProperty).UpdateSource()

        Else
            Tela_Pai.Controlador.Abrir_Dia_Para_Filial()
        End If
    End Sub

    ''' <summary>
    ''' The modal call blocks and returns the button text, and "Não" sets e.Cancelar so the box
    ''' stays unchecked.
    ''' </summary>
    Private Sub Gravar_Log_Mais_Detalhado_Before_Checked(ByVal sender As Object, ByVal e As JaltaRioControls.Before_Check_UnCheckedEventArgs) Handles Gravar_Log_Mais_Detalhado.Before_Checked

        If S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "Ao marcar a opção para gravar log mais detalhado do sistema, o sistema poderá ficar mais lento. Deseja prosseguir?", Gravar_Log_Mais_Detalhado, New String() {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não") = "Não" Then
            e.Cancelar = True
        Else
            e.Cancelar = False
        End If

    End Sub

    ''' <summary>
    ''' Checking the plain detailed log clears the more detailed option.
    ''' </summary>
    Private Sub Gravar_Log_Detalhado_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Gravar_Log_Detalhado.Checked

        Gravar_Log_Mais_Detalhado.IsChecked = False

    End Sub

    ''' <summary>
    ''' Pushes the unchecked state to the source first, as the open-days box does. The confirmation
    ''' dialog then decides whether it stays.
    ''' </summary>
    Private Sub Utilizo_Outros_Sistemas_Before_UnChecked(ByVal sender As Object, ByVal e As JaltaRioControls.Before_Check_UnCheckedEventArgs) Handles Utilizo_Outros_Sistemas.Before_UnChecked

        Utilizo_Outros_Sistemas.GetBindingExpression( _
                            JaltaRioControls.JaltaRioCheckBox.IsCheckedProperty).UpdateSource()

        _Dialogo_Desmarcar_Outros_Sistemas = New S9_Funcoes.Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Ao desmarcar essa opção, o sistema permitirá alterações passíveis de erros nos módulos fiscais (Sped, Sintegra, NFe e SEF), que deverão ser corrigidas MANUALMENTE. Desmarcá-la é EXTREMAMENTE DESACONSELHÁVEL. Tem certeza que deseja desmarcar esta opção?", _
                                                            New String() {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, , , , Utilizo_Outros_Sistemas)

    End Sub

    ''' <summary>
    ''' Only "Não" acts: it rechecks the box and pushes that to the source, while any other answer
    ''' leaves it unchecked.
    ''' </summary>
    Private Sub _Dialogo_Desmarcar_Outros_Sistemas_Dialogo_Concluido(ByVal Dialogo As S9_Funcoes.Dialogo, ByVal e As S9_Funcoes.Dialogo_Concluido_EventArgs) Handles _Dialogo_Desmarcar_Outros_Sistemas.Dialogo_Concluido
        If Dialogo.Botao_Selecionado = "Não" Then

            Utilizo_Outros_Sistemas.IsChecked = True

            Utilizo_Outros_Sistemas.GetBindingExpression( _
                            JaltaRioControls.JaltaRioCheckBox.IsCheckedProperty).UpdateSource()

        End If
    End Sub

    ''' <summary>
    ''' Both icons are zeroed in width and faded out, leaving neither one shown.
    ''' </summary>
    Public Sub Oculta_Icones_IBGE()

        IBGE_Atencao.Width = 0
        JaltaRio_Funcoes.Extensoes_Opacidade.Ocultar(IBGE_Atencao, 200, 0, Nothing, True)

        IBGE_OK.Width = 0
        JaltaRio_Funcoes.Extensoes_Opacidade.Ocultar(IBGE_OK, 200, 0, Nothing, True)

    End Sub

    ''' <summary>
    ''' The warning icon is collapsed and the OK icon is given width 18 and made Visible before its
    ''' fade-in, since the fade animates opacity only.
    ''' </summary>
    Public Sub Exibe_Icone_IBGE_Ok()

        IBGE_Atencao.Width = 0
        JaltaRio_Funcoes.Extensoes_Opacidade.Ocultar(IBGE_Atencao, 200, 0, Nothing, True)

        IBGE_Atencao.Visibility = Windows.Visibility.Collapsed

        IBGE_OK.Width = 18
        IBGE_OK.Visibility = Windows.Visibility.Visible
        JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(IBGE_OK, 200, 0, Nothing, True)

    End Sub

    ''' <summary>
    ''' Mirror of Exibe_Icone_IBGE_Ok, with the roles of the two icons swapped.
    ''' </summary>
    Public Sub Exibe_Icone_IBGE_Atencao()

        IBGE_OK.Width = 0
        JaltaRio_Funcoes.Extensoes_Opacidade.Ocultar(IBGE_OK, 200, 0, Nothing, True)

        IBGE_OK.Visibility = Windows.Visibility.Collapsed

        IBGE_Atencao.Width = 18
        IBGE_Atencao.Visibility = Windows.Visibility.Visible
        JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(IBGE_Atencao, 200, 0, Nothing, True)

    End Sub

    ''' <summary>
    ''' Asks the city controller to resolve the typed city and selected state, then reads back the
    ''' code it found. A zero or Nothing code shows the warning icon and any other code shows the OK
    ''' icon. The controller's Ordem_Cidade is copied into the record in both cases.
    ''' </summary>
    Public Sub VerificarCodigoIBGE()

        Tela_Pai.Controlador.Controlador_Cidade_Geral.VerificaCodigoIBGE(Cidade.Text, Combobox_Estados.Text)

        Dim CodigoIBGE_Auxiliar As String = Tela_Pai.Controlador.Controlador_Cidade_Geral.Codigo_Cidade_IBGE

        If CodigoIBGE_Auxiliar = 0 Or CodigoIBGE_Auxiliar Is Nothing Then
            Exibe_Icone_IBGE_Atencao()
        Else
            Exibe_Icone_IBGE_Ok()
        End If

        Tela_Pai.Controlador.Linha.Ordem_Cidade = Tela_Pai.Controlador.Controlador_Cidade_Geral.Ordem_Cidade

    End Sub

    Private Sub Cidade_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Cidade.Clicou_Lupa

        ' The city search is only offered when Habilita_Corporate is on; otherwise the click does
        ' nothing.
        If Not S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate Then

            Exit Sub

        End If

        ' The search lists cities with Ordem above 0 and a non-empty name, starts from the typed
        ' text, uses the state combo, and targets the Cidade box. It is kept in
        ' Tela_Pai.Busca_Cidades.
        Tela_Pai.Busca_Cidades = New Tela_Busca_Basicos(Of S9_Classe_Dados.Cidades, Cidades)(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Cidades - Busca", Combobox_Estados, Nothing, Cidade.Text, Nothing, Function(A) A.Ordem > 0 And A.Cidade <> "", {"Cidade", "UF", "Ordem"}, "Cidade", {"Cidade", "Estado"}, {300, 100}, New Thickness(200, 50, 200, 50), Cidade, False, False, Nothing, Nothing, , 0, True, True, True, "", Nothing, S9_Classe_Dados.S9DbContext.Modelo_Base.TRES, Nothing)


    End Sub

    ''' <summary>
    ''' Leaving the city or state field reruns the IBGE check, so the icon follows manual edits as
    ''' well as postal-code lookups.
    ''' </summary>
    Private Sub Cidade_LostFocus(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Cidade.LostFocus
        VerificarCodigoIBGE()
    End Sub

    Private Sub Estado_LostFocus(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Combobox_Estados.LostFocus
        VerificarCodigoIBGE()
    End Sub

    ''' <summary>
    ''' The Bloqueado and Inativo checkboxes show or hide the matching tabs on the parent screen as
    ''' they change.
    ''' </summary>
    Private Sub Bloqueado_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Bloqueado.Checked
        Tela_Pai.Exibir_Aba_Bloqueado(True)
    End Sub

    Private Sub Bloqueado_Unchecked(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Bloqueado.Unchecked
        Tela_Pai.Exibir_Aba_Bloqueado(False)
    End Sub


    Private Sub Inativo_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Inativo.Checked
        Tela_Pai.Exibir_Aba_Inativo(True)
    End Sub

    Private Sub Inativo_Unchecked(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Inativo.Unchecked
        Tela_Pai.Exibir_Aba_Inativo(False)
    End Sub

    ''' <summary>
    ''' Builds the code-entry control for the parent screen and shows it over the parent's screens,
    ''' focusing its Informar_Codigo box once it is displayed.
    ''' </summary>
    Private Sub Insere_Tela_Novo_Cliente()

        Dim Novo_Cliente As New BranchCodeEntryControl(Tela_Pai)

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Novo_Cliente, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Sub() Novo_Cliente.Informar_Codigo.Focus(), Nothing, True, Nothing)

    End Sub




End Class
