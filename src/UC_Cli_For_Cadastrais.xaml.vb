' Code-behind for the cadastral details panel of the customer/supplier screen. It reacts to the
' panel's controls and forwards most work to the parent screen Tela_Pai, whose Controlador_Cli_For
' holds the record being edited (Linha), its contacts, countries, cities and configuration.
' Leaving Codigo loads the typed code through Tela_Pai.Editar, and the next-code menu picks a code
' range by record type and passes it to Clicou_Próximo. Both paths save the pinned fields with
' Guarda_Dados_Persistentes before the load and put them back with Retorna_Dados_Persistentes
' afterwards. City, state and CEP changes all end in VerificarCodigoIBGE, which shows either the
' OK icon or the attention icon.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports S9_Funcoes
Imports S9_Funcoes.Funcoes
Imports JaltaRio_Funcoes
Imports JaltaRio_Funcoes.Arvore_Visual
Imports S9_Classe_Dados
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports System.Data.Entity
Imports JaltaRio_Classe_Dados


Partial Public Class CustomerSupplierDetailsView
    Inherits UserControl


    ''' <summary>
    ''' Declared WithEvents so that each new Dialogo assigned in B_Apagar_Contato_Click is wired to
    ''' DLG_Apagar_Contato_Dialogo_Concluido through its Handles clause; assigning a new dialog
    ''' unhooks the previous one.
    ''' </summary>
    Private WithEvents DLG_Apagar_Contato As Dialogo

    ''' <summary>
    ''' Largest number of digits a Codigo may have: 11 when Ambiente.Clientes.LanreTor_S is on,
    ''' otherwise 10. This matches Maximo_Bd in MenuItem_Prox_Cod_Click, where 9999999999 is the
    ''' largest 10-digit value and 99999999999 the largest 11-digit one.
    ''' </summary>
    Public ReadOnly Property Tamanho_Limite_Campo_Codigo() As Int64
        Get

            If Ambiente.Clientes.LanreTor_S Then
                Return 11
            End If

            Return 10
        End Get
    End Property


    ''' <summary>
    ''' Recreated on each click of the CEP magnifier; WithEvents moves the Concluiu_Pesquisa_Cep and
    ''' Fechou_Tela handlers to the new instance.
    ''' </summary>
    Private WithEvents _UC_Cep As UC_CEP
    ''' <summary>
    ''' The Aux_ fields carry pinned values from Guarda_Dados_Persistentes to
    ''' Retorna_Dados_Persistentes. Each is written only while its label is pinned, so it may hold a
    ''' value from an earlier record.
    ''' </summary>
    Private Aux_Cidade As String
    Private Aux_Estado As String
    Private Aux_Tipo As String
    Private Aux_Fisica_Juridica As String
    Private Aux_Pais As Integer
    Private _Tela_Pai As Tela_Cli_For

    Public Sub New()
        ' Esta chamada é exigida pelo designer.
        InitializeComponent()
        ' Adicione qualquer inicialização após a chamada InitializeComponent().

    End Sub

    Public Property Tela_Pai() As Tela_Cli_For
        Get
            Return _Tela_Pai
        End Get
        Set(ByVal value As Tela_Cli_For)
            _Tela_Pai = value
        End Set
    End Property

    Private Sub TextBox_Contato_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Walks up from the focused textbox to the list item that contains it. Selecting that
        ' item's data makes edit and delete act on the row the user is typing in. When no item is
        ' found, the selection is left unchanged.
        Dim Item As JaltaRioControls.JaltaRioListBoxItem = Localiza_Visual_Parent(Of JaltaRioControls.JaltaRioListBoxItem)(CType(e.OriginalSource, TextBox), Nothing)

        If Item Is Nothing Then Exit Sub
        Lista_Contatos.SelectedItem = Item.DataContext

    End Sub

    Private Sub B_Adicionar_Contato_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Adicionar_Contato.Click

        ' Ordem 0 asks the parent screen for a new contact; Edita_Contato passes the selected
        ' contact's Ordem instead.
        _Tela_Pai.Chama_Adicionar_Editar_Contato(0)

    End Sub

    Private Sub B_Editar_Contato_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Editar_Contato.Click

        Edita_Contato()

    End Sub

    Private Sub Lista_Contatos_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Lista_Contatos.MouseDoubleClick

        ' Only a double-click that lands on a list item opens the editor; clicks on empty list
        ' space are ignored.
        If Verifica_Se_Clicou_ListBoxItem(e) Then Edita_Contato()

    End Sub


    Private Sub Template_Simples_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles Template_Simples.Checked
        ' The two radio buttons switch between the simple and the complete contact templates by
        ' resource key; see Troca_Template.
        Troca_Template("Contatos_Clientes_Simples")
    End Sub

    Private Sub Template_Completo_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles Template_Completo.Checked
        Troca_Template("Contatos_Clientes_Completo")
    End Sub

    Private Sub Bloqueado_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles Bloqueado.Checked
        ' Each flag checkbox forwards to a matching parent pair: Checked calls the Desce_ method
        ' and Unchecked calls the Sobe_ method. The SPC checkbox below follows the same pattern.
        Tela_Pai.Desce_Bloqueado()
    End Sub

    Private Sub Bloqueado_Unchecked(sender As Object, e As System.Windows.RoutedEventArgs) Handles Bloqueado.Unchecked
        Tela_Pai.Sobe_Bloqueado()
    End Sub

    Private Sub Inativo_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles Inativo.Checked
        Tela_Pai.Desce_Inativo()
    End Sub

    Private Sub Inativo_Unchecked(sender As Object, e As System.Windows.RoutedEventArgs) Handles Inativo.Unchecked
        Tela_Pai.Sobe_Inativo()
    End Sub


    Private Sub Codigo_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles Codigo.GotFocus

        Dim Teste As Integer
        Teste = 0

    End Sub

    Private Sub Codigo_LostFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles Codigo.LostFocus

        ' A disabled Codigo means the code cannot be typed, so losing focus must not trigger a
        ' lookup.
        If Codigo.IsEnabled = False Then Exit Sub
        ' The text is normalised with DChecker paused. Non-numeric text such as "abc" and negative
        ' values such as "-5" both become "0".
        Tela_Pai.DChecker.Pausado = True
        If IsNumeric(Codigo.Text) = False Then Codigo.Text = "0"
        If Val(Codigo.Text) < 0 Then
            Codigo.Text = "0"
        End If
        Tela_Pai.DChecker.Pausado = False
        Dim Aux_Texto_Tipo As String
        Dim Aux_Numero_Digitado As String
        Aux_Numero_Digitado = Codigo.Text
        ' Codigo.Text is compared numerically here, so "0" (including a value just normalised to
        ' "0") ends the handler without loading anything.
        If Codigo.Text = 0 Then Exit Sub
        ' When focus left Codigo for one of the parent's buttons, the lookup is usually skipped.
        ' New and Back always skip it. Save skips it only when Busca_Codigo_Repetido returns "",
        ' meaning no conflict was found; otherwise the record is loaded first.
        If TypeOf Keyboard.FocusedElement Is Button Then
            Select Case CType(Keyboard.FocusedElement, Button).Name
                Case Tela_Pai.B_Novo.Name
                    Exit Sub
                Case Tela_Pai.B_Gravar.Name
                    If Tela_Pai.Controlador_Cli_For.Busca_Codigo_Repetido(Val(Codigo.Text)) = "" Then Exit Sub
                Case Tela_Pai.B_Voltar.Name
                    Exit Sub
            End Select
        End If
        ' Tipo is read before Editar replaces the record, so it can be reapplied when the typed
        ' code belongs to an existing record (Ordem not 0).
        Aux_Texto_Tipo = Tela_Pai.Controlador_Cli_For.Linha.Tipo
        Tela_Pai.Guarda_Dados_Persistentes()
        ' The typed code is passed both as the code to load and as the fallback code.
        Tela_Pai.Editar(Aux_Numero_Digitado, False, Aux_Numero_Digitado, False)
        If (Tela_Pai.Controlador_Cli_For.Linha.Ordem <> 0) Then
            Tela_Pai.Controlador_Cli_For.Linha.Tipo = Aux_Texto_Tipo
            Tela_Pai.Retorna_Dados_Persistentes()

        End If
    End Sub

    Private Sub Codigo_PreviewTextInput(sender As Object, e As System.Windows.Input.TextCompositionEventArgs) Handles Codigo.PreviewTextInput

        ' Verifica_Tecla_Integer returning "" marks the character as rejected; handling the event
        ' stops it reaching the box, so only characters it accepts are typed. RG uses the same
        ' filter.
        If Verifica_Tecla_Integer(CChar(e.Text), False) = "" Then
            e.Handled = True
        End If

    End Sub

    Private Sub Fis_Jur_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles Fis_Jur.SelectionChanged

        If IsNothing(Fis_Jur.SelectedItem) Then Exit Sub

        ' Pessoa_Combo lists the subtypes valid for the chosen person kind. If the record's
        ' current Fisica_Juridica_Tipo is not in the new list, it is cleared. For example, a
        ' Jurídica subtype left over after switching to Física gives Count 0 and is reset to "".
        Dim C As Enum_Combo = Fis_Jur.SelectedItem
        Dim Cidade_Pais_Bnz As Boolean = False
        Select Case C.Codigo
            Case Ex_Enumeradores.Ler_Codigo(Enumerador.Fisica_Juridica_Cliente.Física)
                Me.Pessoa_Combo.ItemsSource = Enumerador.Listas.Geral.Lista_Fisica_Juridica_Tipo_Cliente_Fisica
                If Enumerador.Listas.Geral.Lista_Fisica_Juridica_Tipo_Cliente_Fisica.Where(Function(C1) C1.Codigo = Tela_Pai.Controlador_Cli_For.Linha.Fisica_Juridica_Tipo).Count = 0 Then
                    Cidade_Pais_Bnz = True
                End If

            Case Ex_Enumeradores.Ler_Codigo(Enumerador.Fisica_Juridica_Cliente.Júridica)
                Me.Pessoa_Combo.ItemsSource = Enumerador.Listas.Geral.Lista_Fisica_Juridica_Tipo_Cliente_Juridica
                If Enumerador.Listas.Geral.Lista_Fisica_Juridica_Tipo_Cliente_Juridica.Where(Function(C1) C1.Codigo = Tela_Pai.Controlador_Cli_For.Linha.Fisica_Juridica_Tipo).Count = 0 Then
                    Cidade_Pais_Bnz = True
                End If

        End Select

        ' Any other kind, such as Estrangeiro, leaves Pessoa_Combo's list unchanged. An
        ' Estrangeiro record with no state gets the Exterior state code so that a state is filled
        ' in.
        If C.Codigo = Ex_Enumeradores.Ler_Codigo(Enumerador.Fisica_Juridica_Cliente.Estrangeiro) AndAlso Tela_Pai.Controlador_Cli_For.Linha.Estado = "" Then
            Tela_Pai.Controlador_Cli_For.Linha.Estado = Ex_Enumeradores.Ler_Codigo((Enumerador.Estados.Exterior))
        End If

        ' Also turns a Nothing subtype into "" even when the list check passed.
        If Cidade_Pais_Bnz OrElse Tela_Pai.Controlador_Cli_For.Linha.Fisica_Juridica_Tipo Is Nothing Then
            Tela_Pai.Controlador_Cli_For.Linha.Fisica_Juridica_Tipo = ""
        End If

    End Sub

    Private Sub Estado_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles Estado.SelectionChanged

        'Ocultando o ícone de validação do cód. cidade do IBGE
        If Tela_Pai.Controlador_Cli_For.Linha.Estado = Ex_Enumeradores.Ler_Codigo(Enumerador.Estados.Exterior) Then
            Grid_Validacao_IBGE.Visibility = Windows.Visibility.Collapsed
        Else
            Grid_Validacao_IBGE.Visibility = Windows.Visibility.Visible
        End If

    End Sub

    Private Sub MenuItem_Prox_Cod_Click(sender As Object, e As System.Windows.RoutedEventArgs)

        Dim Aux_Texto_Tipo As String = ""
        Dim Minimo As Int64 = 0
        Dim Maximo As Int64 = 0
        ' Maximo_Bd is the largest code the database field allows: 10 digits, or 11 with
        ' LanreTor_S. It mirrors Tamanho_Limite_Campo_Codigo.
        Dim Maximo_Bd As Int64 = 9999999999
        If Ambiente.Clientes.LanreTor_S Then
            Maximo_Bd = 99999999999
        End If
        Prox_Cliente.Focus()
        ' The clicked item's menu name decides the range. Each type reads its own
        ' FAIXA_CODIGO_DE/ATE pair from the configuration and sets the matching type letter: C, F,
        ' R, S or O.
        Dim Chamou As String = Menus.Retorna_Menu_Clicado(CType(e.OriginalSource, JaltaRioControls.JaltaRioMenuItem))
        Tela_Pai.DChecker.Forcar_Carregar(False)
        If Chamou = "PROX_CLIENTE" Then
            Minimo = Tela_Pai.Controlador_Cli_For.Configuracao.CLIENTE_FAIXA_CODIGO_DE
            Maximo = Tela_Pai.Controlador_Cli_For.Configuracao.CLIENTE_FAIXA_CODIGO_ATE
            Aux_Texto_Tipo = "C"
        End If
        If Chamou = "PROX_FORNECEDOR" Then
            Minimo = Tela_Pai.Controlador_Cli_For.Configuracao.FORNECEDOR_FAIXA_CODIGO_DE
            Maximo = Tela_Pai.Controlador_Cli_For.Configuracao.FORNECEDOR_FAIXA_CODIGO_ATE
            Aux_Texto_Tipo = "F"
        End If
        If Chamou = "PROX_REVENDEDOR" Then
            Minimo = Tela_Pai.Controlador_Cli_For.Configuracao.REVENDEDOR_FAIXA_CODIGO_DE
            Maximo = Tela_Pai.Controlador_Cli_For.Configuracao.REVENDEDOR_FAIXA_CODIGO_ATE
            Aux_Texto_Tipo = "R"
        End If
        If Chamou = "PROX_COMISSIONADO" Then
            Minimo = Tela_Pai.Controlador_Cli_For.Configuracao.COMISSIONADO_FAIXA_CODIGO_DE
            Maximo = Tela_Pai.Controlador_Cli_For.Configuracao.COMISSIONADO_FAIXA_CODIGO_ATE
            Aux_Texto_Tipo = "S"
        End If

        If Chamou = "PROX_OUTROS" Then
            Minimo = Tela_Pai.Controlador_Cli_For.Configuracao.OUTROS_FAIXA_CODIGO_DE
            Maximo = Tela_Pai.Controlador_Cli_For.Configuracao.OUTROS_FAIXA_CODIGO_ATE
            Aux_Texto_Tipo = "O"
        End If

        ' Employee codes are issued only after the user confirms the dialog, so the range is read
        ' and Clicou_Próximo is called inside the completion handler. The method returns at once
        ' and never reaches the shared range checks below.
        If Chamou = "PROX_FUNCIONARIO" Then

            Dim DLG_Funcionario As New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção",
                "Para cadastrar um Funcionário, este cadastro deve ser efetuado através da tela de Cadastro de Funcionário no Menu 'Empresa'. Deseja continuar?",
                        {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Largura_Padrao_Tamanho_1, Nothing, Tipo, False, "", True, False)

            AddHandler DLG_Funcionario.Dialogo_Concluido, Sub(Dialogo As Dialogo, args As Dialogo_Concluido_EventArgs)

                            If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

                            Minimo = Tela_Pai.Controlador_Cli_For.Configuracao.FUNCIONARIO_FAIXA_CODIGO_DE
                            Maximo = Tela_Pai.Controlador_Cli_For.Configuracao.FUNCIONARIO_FAIXA_CODIGO_ATE
                            Aux_Texto_Tipo = "U"

                            ' Caps an unset (0) or oversized maximum at Maximo_Bd. Unlike the
                            ' other types, this path does not force Maximo_Bd when Corporate is
                            ' off.
                            If Maximo = 0 Or Maximo > Maximo_Bd Then Maximo = Maximo_Bd

                            If Aux_Texto_Tipo = "" Then Exit Sub
                            Clicou_Próximo(Minimo, Maximo, Aux_Texto_Tipo)
                        End Sub
            Exit Sub

        End If

        ' An ATE of 0 means no upper limit, and values above the field size are capped. For
        ' example, a client range of 1000 to 0 becomes 1000 to 9999999999.
        If Maximo = 0 Or Maximo > Maximo_Bd Then Maximo = Maximo_Bd
        'Verifica o limite máximo do tamanho do Código
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            Maximo = Maximo_Bd
        End If

        ' An empty type means the clicked item matched none of the known menu names, so no code is
        ' issued.
        If Aux_Texto_Tipo = "" Then Exit Sub
        Clicou_Próximo((Minimo), (Maximo), Aux_Texto_Tipo)
    End Sub


    Private Sub B_Apagar_Contato_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Apagar_Contato.Click


        ' The message dialog is built with no buttons and its result is not handled.
        If Lista_Contatos.SelectedItem Is Nothing Then
            Dim DLG_Selecione As Dialogo = New Dialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Remover", "Selecione ao menos um contato para remover.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Largura_Padrao_Tamanho_1, Nothing, B_Apagar_Contato, False, "", True, False)
            Exit Sub
        End If

        ' The query's typed range variable casts each selected object to Cli_For_Contatos. The
        ' list travels to the dialog as its extra parameter and comes back in Dialogo_Concluido as
        ' e.Parametros_Adicionais.
        Dim Contatos_Selecionados As New List(Of Cli_For_Contatos)
        Contatos_Selecionados.AddRange(
            (From Contato_Selecionado As Cli_For_Contatos In Lista_Contatos.SelectedItems.Cast(Of Object)()
             Select Contato_Selecionado))

        DLG_Apagar_Contato = New Dialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Remover", "Deseja realmente remover do banco de dados o(s) contato(s) selecionado(s) ?",
                {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Largura_Padrao_Tamanho_1, Contatos_Selecionados, B_Apagar_Contato, False, "", True, False)


    End Sub


    Private Sub DLG_Apagar_Contato_Dialogo_Concluido(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs) Handles DLG_Apagar_Contato.Dialogo_Concluido

        ' Any answer other than "Não" goes ahead with the deletion.
        If Dialogo.Botao_Selecionado = "Não" Then Return

        Dim Contatos_Selecionados As List(Of Cli_For_Contatos) = e.Parametros_Adicionais

        ' Contacts are removed from the controller's in-memory list first; Gravar_Lista_Sync then
        ' writes the changed list.
        For i = 0 To Contatos_Selecionados.Count - 1
            _Tela_Pai.Controlador_Cli_For.Controlador_Contatos.Lista.Remove(Contatos_Selecionados(i))
        Next
        _Tela_Pai.Controlador_Cli_For.Controlador_Contatos.Gravar_Lista_Sync()

        ' When no contacts remain, focus goes back to the add button once the dialog closes.
        If _Tela_Pai.Controlador_Cli_For.Controlador_Contatos.Lista.Count = 0 Then
            Dialogo.Retorno_Foco = B_Adicionar_Contato
        End If

        Dim mensagem As String = "Apagou " & Contatos_Selecionados.Count & " contato(s) do cliente " &
                                    "Ordem:" & _Tela_Pai.Controlador_Cli_For.Linha.Ordem & " " &
                                    "Código:" & _Tela_Pai.Controlador_Cli_For.Linha.Codigo & " " &
                                    "Nome:" & _Tela_Pai.Controlador_Cli_For.Linha.Nome

        ' The basic log entry is always written. The detailed entry below is written only when the
        ' branch enables Gravar_Log_Mais_Detalhado.
        Util.Log.Log.Escrever(Util.Log.Enum.Modulo.CliFor, Util.Log.Enum.Telas.Cli_For_Cadastro, Util.Log.Enum.Acao_BASICO.Apagar, mensagem)

        If Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado Then
            Dim log As String = "Removeu " & Contatos_Selecionados.Count & " contatos. Ordem / Nome: ["
            ' Appends "Ordem - Nome," for each contact, then swaps the trailing comma for "]". For
            ' example, contacts 5 "X" and 7 "Y" give "Removeu 2 contatos. Ordem / Nome: [5 - X,7 -
            ' Y]".
            Contatos_Selecionados.Select(Function(i) New With {i.Ordem, i.Nome}).ToList.ForEach(Sub(F) log += F.Ordem & " - " & F.Nome & ",")
            log = log.Remove(log.Length - 1) & "]"
            Tela_Pai.Grava_Log(log, Funcoes_Util_Dados.Tipo_Log.Cli_For)
        End If

    End Sub

    Private Sub Codigo_Pais_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Codigo_Pais.Clicou_Lupa

        ' Opens the country search, seeded with the code already typed; Codigo_Pais is passed as
        ' the control that receives the result.
        _Tela_Pai.Controlador_Cli_For.Detalhe_Paises.Selecionar(
            _Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Países - Busca", TelPrinc, Nothing, Codigo_Pais.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Codigo_Pais, False, False,
            Ambiente.Estilo_Borda_Fundo_Modulos.Nenhum, Nothing, 0, True, True, True, "")

    End Sub


    Private Sub SPC_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles SPC.Checked
        Tela_Pai.Desce_SPC()

    End Sub

    Private Sub SPC_Unchecked(sender As Object, e As System.Windows.RoutedEventArgs) Handles SPC.Unchecked
        Tela_Pai.Sobe_SPC()

    End Sub

    Private Sub Tipo_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles Tipo.SelectionChanged

        ' Só entra nesse procedimento quando trocar o valor do campo. 
        ' Por isso foi colocada verificação "Retornou se o Trocou".
        Static bnz_Retornou As Boolean = False
        ' The flag is Static, so it survives between calls. It is set only while this handler
        ' writes the previous value back, and the nested SelectionChanged that the write raises
        ' returns here.
        If bnz_Retornou Then Exit Sub

        ' Types U (employee) and T (carrier) cannot be chosen by hand. Any other type goes
        ' straight to Trocou_Tipo to update the icon and the fields.
        If Tipo.SelectedValue = "U" Then

            ' A change event whose removed item has the same code as the new value is not a real
            ' change, so no warning is shown.
            If e.RemovedItems.Count > 0 AndAlso e.RemovedItems(0).Codigo = Tipo.SelectedValue Then Exit Sub
            Dim DLG_Funcionarios As New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção",
                                                "O tipo Funcionário não é permitido para cadastros manuais. Nesse caso, utilize a opção 'Funcionários', no menu principal 'Cadastros', para esse registro.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Largura_Padrao_Tamanho_1, Nothing, Tipo, False, "", True, False)

            ' Without a previous item there is nothing to restore. The warning is then shown, but
            ' the selection stays and Trocou_Tipo is not called.
            If e.RemovedItems.Count > 0 Then
                ' O Bnz_Retornou serve para esse procedimento entrar apenas uma vez.
                bnz_Retornou = True

                ' Writing the old code back raises SelectionChanged again, which returns at once
                ' because of the flag. UpdateTarget then resyncs the combo with its binding. For
                ' example, choosing U over C ends with C selected.
                Tipo.SelectedValue = CType(e.RemovedItems(0), JaltaRio_Funcoes.Enum_Combo).Codigo
                Tipo.GetBindingExpression(Selector.SelectedValueProperty).UpdateTarget()

                bnz_Retornou = False
                Exit Sub
            End If

        ElseIf Tipo.SelectedValue = "T" Then

            If e.RemovedItems.Count > 0 AndAlso e.RemovedItems(0).Codigo = Tipo.SelectedValue Then Exit Sub
            Dim DLG_Transportadoras As New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção",
                                                   "O tipo Transportadora não é permitido para cadastros manuais. Nesse caso, utilize a opção 'Transportadora', no menu 'Cadastros>Outros>Transportadora', para esse registro.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Largura_Padrao_Tamanho_1, Nothing, Tipo, False, "", True, False)

            If e.RemovedItems.Count > 0 Then
                ' O Bnz_Retornou serve para esse procedimento entrar apenas uma vez.
                bnz_Retornou = True

                Tipo.SelectedValue = CType(e.RemovedItems(0), JaltaRio_Funcoes.Enum_Combo).Codigo
                Tipo.GetBindingExpression(Selector.SelectedValueProperty).UpdateTarget()

                bnz_Retornou = False
                Exit Sub
            End If
        Else
            Trocou_Tipo()

        End If

    End Sub

    Private Sub Nome_LostFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles Nome.LostFocus
        ' Duplicate-name checks run only when the parent enables them. A non-zero Ordem converts
        ' to True, so records that already exist skip the check and only new records (Ordem 0) are
        ' compared.
        If Not Tela_Pai.Verifica_Nome_Repetido Then Exit Sub
        If Tela_Pai.Controlador_Cli_For.Linha.Ordem Then Exit Sub
        ' Pushes the typed name into the bound record before the lookup, so the record and the box
        ' agree.
        Nome.GetBindingExpression(JaltaRioControls.JaltaRioTextBox.TextProperty).UpdateSource()

        ' Busca_Nome_Repetido returns 0 for no match, which clears the warning; otherwise the
        ' warning names the code that owns the name.
        Dim cod As Int64 = Tela_Pai.Controlador_Cli_For.Busca_Nome_Repetido(Nome.Text)
        If cod = 0 Then
            Nome.Mensagem_Atencao = ""
        Else
            Nome.Mensagem_Atencao = "O nome digitado já está em uso pelo código " & cod & "."
        End If

    End Sub

    Private Sub CPF_LostFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles CPF.LostFocus

        ' Same rule as for Nome: only new records (Ordem 0) look for a repeated CPF, and the
        ' warning is cleared when the lookup returns 0.
        If Tela_Pai.Controlador_Cli_For.Linha.Ordem Then Exit Sub

        Dim cod As Int64 = Tela_Pai.Controlador_Cli_For.Busca_CPF_Repetido(CPF.Text)
        If cod = 0 Then
            CPF.Mensagem_Atencao = ""
        Else
            CPF.Mensagem_Atencao = "O CPF digitado já está em uso pelo código " & cod & "."
        End If

    End Sub

    Private Sub TelAdic_PreviewTextInput(sender As Object, e As System.Windows.Input.TextCompositionEventArgs) Handles TelPrinc.PreviewTextInput, TelAdic.PreviewTextInput

        ' Any non-blank character typed in either phone box clears the error text on both boxes.
        If e.Text.Trim.Length > 0 Then 'EVENTUALMENTE EXISTE ALGO VAZIO ""
            TelPrinc.Mensagem_Erro = String.Empty
            TelAdic.Mensagem_Erro = String.Empty
        End If
    End Sub

    Private Sub CEP_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles CEP.Clicou_Lupa

        ' A new search control is created on each click; its completion and close events are
        ' handled below.
        _UC_Cep = New UC_CEP(Ambiente.Estilo_Borda_Fundo_Modulos.Nenhum)
        Me._UC_Cep.Exibir_Tela_Cep(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, CEP, CEP.Text)

    End Sub

    Private Sub UC_CEP_Concluiu_Pesquisa(Logradouro As Logradouros_Detalhe) Handles _UC_Cep.Concluiu_Pesquisa_Cep

        ' Copies the found address into the record. Endereco is cut to its first 50 characters.
        Tela_Pai.Controlador_Cli_For.Linha.CEP = Logradouro.Cep
        Tela_Pai.Controlador_Cli_For.Linha.Endereco = Strings.Left(Logradouro.Tipo_Endereco, 50)
        Tela_Pai.Controlador_Cli_For.Linha.Bairro = Logradouro.Bairro
        Tela_Pai.Controlador_Cli_For.Linha.Cidade = Logradouro.Cidade
        Tela_Pai.Controlador_Cli_For.Linha.Estado = Logradouro.Estado

        ' Retorna Brasil para campo de país vindo do CEP
        ' Somente se o País já não estiver definido como Brasil
        If (Tela_Pai.Controlador_Cli_For.Detalhe_Paises IsNot Nothing AndAlso Not Tela_Pai.Controlador_Cli_For.Detalhe_Paises.Valor_Salvar = 1058) Then
            Tela_Pai.Controlador_Cli_For.Detalhe_Paises.Valor_Salvar = 1058
        End If


        'Chama a verificação para o ícone de código do IBGE
        VerificarCodigoIBGE()

    End Sub

    Private Sub _UC_Cep_Fechou_Tela() Handles _UC_Cep.Fechou_Tela
        ' Returns focus to the CEP box when the search closes, whether or not an address was
        ' chosen.
        CEP.Focus()
    End Sub

    Public Sub Menu_Proxico_Codigo_Click()

        ' Lets the parent open the next-code submenu from code and put focus on its first item.
        MenuItem_Prox_Cod.IsSubmenuOpen = True
        Prox_Cliente.Focus()

    End Sub


    Private Sub Menu_Prox_Cod_Unloaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Menu_Prox_Cod.Unloaded
        ' When the menu is unloaded, focus returns to the Codigo box.
        Codigo.Focus()
    End Sub


    Private Sub Menu_Prox_Cod_PreviewKeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Menu_Prox_Cod.PreviewKeyDown

        ' Up and Down move keyboard focus between menu items and Escape returns to Codigo. All
        ' other keys have Handled set back to False so the menu still sees them.
        e.Handled = True
        If e.Key = Key.Down Then
            Dim ElementoFoco As FrameworkElement = CType(Keyboard.FocusedElement, FrameworkElement)
            If ElementoFoco IsNot Nothing Then ElementoFoco.MoveFocus(New System.Windows.Input.TraversalRequest(FocusNavigationDirection.Next))
        ElseIf e.Key = Key.Up Then
            Dim ElementoFoco As FrameworkElement = CType(Keyboard.FocusedElement, FrameworkElement)
            If ElementoFoco IsNot Nothing Then ElementoFoco.MoveFocus(New System.Windows.Input.TraversalRequest(FocusNavigationDirection.Previous))
        ElseIf e.Key = Key.Escape Then
            Codigo.Focus()
        Else
            e.Handled = False
        End If

    End Sub

    Private Sub Edita_Contato()

        If Lista_Contatos.SelectedItem Is Nothing Then
            Dim DLG_Selecione As Dialogo = New Dialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Editar", "Selecione ao menos um contato para editar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Largura_Padrao_Tamanho_1, Nothing, B_Editar_Contato, False, "", True, False)
            Exit Sub
        End If

        ' The selected contact's Ordem identifies the contact for the parent's editor; see
        ' B_Adicionar_Contato_Click for the new-contact case.
        Dim Contato_Selecionado As Cli_For_Contatos = CType(Lista_Contatos.SelectedValue, Cli_For_Contatos)
        _Tela_Pai.Chama_Adicionar_Editar_Contato(Contato_Selecionado.Ordem)

    End Sub

    Private Sub Troca_Template(ByVal Nome As String)

        ' Checked handlers can fire while the XAML is still loading, before Lista_Contatos is
        ' assigned, so the switch is skipped then.
        If Lista_Contatos Is Nothing Then Exit Sub

        ' FindResource throws if the key is missing, so the keys passed in must exist in the
        ' resources in scope. The list then fades in from 0 to 1 over 150.
        Dim dataTemplate As DataTemplate = CType(FindResource(Nome), DataTemplate)
        Lista_Contatos.ItemTemplate = dataTemplate

        Animar_Opacidade(Lista_Contatos, 0, 1, 150, 0, Nothing,
            True)

    End Sub

    Public Sub Clicou_Próximo(Minimo As Int64, Maximo As Int64, Texto_Tipo As String)

        ' A next code is issued only while Codigo is blank; a code already typed or loaded is
        ' never overwritten.
        If Codigo.Text <> "" Then Exit Sub
        ' Verifico se o registro está Novo e na Edição. Se estiver irei chamar procedimento de próximo código.
        _Tela_Pai.Guarda_Dados_Persistentes()

        ' Proximo_Codigo takes the maximum first and the minimum second. UpdateTarget shows the
        ' new code in the box, and UpdateSource writes the box back into the record.
        _Tela_Pai.Controlador_Cli_For.Proximo_Codigo((Maximo), (Minimo))
        Codigo.GetBindingExpression(JaltaRioControls.JaltaRioTextBox.TextProperty).UpdateTarget()
        Codigo.GetBindingExpression(JaltaRioControls.JaltaRioTextBox.TextProperty).UpdateSource()

        _Tela_Pai.Retorna_Dados_Persistentes()

        ' The type is set after the pinned values are restored, so the type of the chosen menu
        ' item wins over a pinned Tipo.
        _Tela_Pai.Controlador_Cli_For.Linha.Tipo = Texto_Tipo
        Trocou_Tipo()

        ' The result is checked against the range. For a range of 100 to 199, a result of 50
        ' becomes 100, while 250 shows "not found" and resets the screen with Novo. A Maximo of 0
        ' disables the upper check. Only an in-range result moves focus to Nome.
        If _Tela_Pai.Controlador_Cli_For.Linha.Codigo < Minimo Then
            _Tela_Pai.Controlador_Cli_For.Linha.Codigo = Minimo
        Else
            If _Tela_Pai.Controlador_Cli_For.Linha.Codigo > Maximo And Maximo > 0 Then
                Call Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Atenção", "Não foi possível encontrar o próximo código.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Largura_Padrao_Tamanho_1, Nothing, Codigo, Nothing, "", TextAlignment.Center, False, True, False)
                _Tela_Pai.Novo(False, 0, False)
                Exit Sub
            End If
            Nome.Focus()
        End If


    End Sub

    ''' <summary>
    ''' Saves the value of each pinned field: the city and state as shown in their boxes, and the
    ''' type, person kind and country from the record. Call it before a different record replaces
    ''' Linha, then call Retorna_Dados_Persistentes afterwards.
    ''' </summary>
    Public Sub Guarda_Dados_Persistentes()

        If Me.Label_Cidade.Pinado Then
            Aux_Cidade = Cidade.Text
        End If

        If Me.Label_Estado.Pinado Then
            Aux_Estado = Estado.Text
        End If

        If Me.Label_Tipo.Pinado Then
            Aux_Tipo = _Tela_Pai.Controlador_Cli_For.Linha.Tipo
        End If

        If Me.Label_Fis_Jur.Pinado Then
            Aux_Fisica_Juridica = _Tela_Pai.Controlador_Cli_For.Linha.Fisica_Juridica
        End If

        If Me.Label_Pais.Pinado Then
            Aux_Pais = _Tela_Pai.Controlador_Cli_For.Detalhe_Paises.Valor_Chave
        End If

    End Sub


    ''' <summary>
    ''' Writes the saved values into the current record, but only for labels still pinned. Unpinned
    ''' fields keep what the loaded record holds.
    ''' </summary>
    Public Sub Retorna_Dados_Persistentes()

        If Me.Label_Cidade.Pinado Then
            _Tela_Pai.Controlador_Cli_For.Linha.Cidade = Aux_Cidade
        End If

        If Me.Label_Estado.Pinado Then
            _Tela_Pai.Controlador_Cli_For.Linha.Estado = Aux_Estado
        End If

        If Me.Label_Tipo.Pinado Then
            _Tela_Pai.Controlador_Cli_For.Linha.Tipo = Aux_Tipo
        End If

        If Me.Label_Fis_Jur.Pinado Then
            _Tela_Pai.Controlador_Cli_For.Linha.Fisica_Juridica = Aux_Fisica_Juridica
        End If

        If Me.Label_Pais.Pinado Then
            _Tela_Pai.Controlador_Cli_For.Detalhe_Paises.Valor_Chave = Aux_Pais
        End If

    End Sub

    Public Sub Trocou_Tipo()

        ' Reads the record's Tipo back into the combo first, so a Tipo set in code (as in
        ' Clicou_Próximo) decides the icon.
        Tipo.GetBindingExpression(Selector.SelectedValueProperty).UpdateTarget()
        Dim R As Style
        ' Each type letter selects an icon style, a letter and a tooltip on the parent.
        ' TryFindResource returns Nothing for a missing style, and the current style is then kept.
        ' An unknown letter leaves the icon unchanged.
        If Tipo.SelectedValue = "C" Then
            R = CType(_Tela_Pai.TryFindResource("Icone_Cli_For_Cliente"), Style)
            _Tela_Pai.Texto_Icone_Cliente.Text = "C"
            If Not IsNothing(R) Then _Tela_Pai.Icone_Cliente.Style = R
            _Tela_Pai.Icone_Cliente.ToolTip = "Cliente"
        End If
        If Tipo.SelectedValue = "F" Then
            R = CType(_Tela_Pai.TryFindResource("Icone_Cli_For_Fornecedor"), Style)
            _Tela_Pai.Texto_Icone_Cliente.Text = "F"
            If Not IsNothing(R) Then _Tela_Pai.Icone_Cliente.Style = R
            _Tela_Pai.Icone_Cliente.ToolTip = "Fornecedor"
        End If
        If Tipo.SelectedValue = "R" Then
            R = CType(_Tela_Pai.TryFindResource("Icone_Cli_For_Revendedor"), Style)
            _Tela_Pai.Texto_Icone_Cliente.Text = "R"
            If Not IsNothing(R) Then _Tela_Pai.Icone_Cliente.Style = R
            _Tela_Pai.Icone_Cliente.ToolTip = "Revendedor"
        End If
        If Tipo.SelectedValue = "T" Then
            R = CType(_Tela_Pai.TryFindResource("Icone_Cli_For_Transportadora"), Style)
            _Tela_Pai.Texto_Icone_Cliente.Text = "T"
            If Not IsNothing(R) Then _Tela_Pai.Icone_Cliente.Style = R
            _Tela_Pai.Icone_Cliente.ToolTip = "Transportadora"
        End If
        If Tipo.SelectedValue = "O" Then
            R = CType(_Tela_Pai.TryFindResource("Icone_Cli_For_Outros"), Style)
            _Tela_Pai.Texto_Icone_Cliente.Text = "O"
            If Not IsNothing(R) Then _Tela_Pai.Icone_Cliente.Style = R
            _Tela_Pai.Icone_Cliente.ToolTip = "Outros"
        End If
        If Tipo.SelectedValue = "S" Then
            R = CType(_Tela_Pai.TryFindResource("Icone_Cli_For_Comissionado"), Style)
            _Tela_Pai.Texto_Icone_Cliente.Text = "S"
            If Not IsNothing(R) Then _Tela_Pai.Icone_Cliente.Style = R
            _Tela_Pai.Icone_Cliente.ToolTip = Ambiente.Sistema.Texto_Editavel_Comissionado
        End If
        If Tipo.SelectedValue = "U" Then
            R = CType(_Tela_Pai.TryFindResource("Icone_Cli_For_Funcionario"), Style)
            _Tela_Pai.Texto_Icone_Cliente.Text = "U"
            If Not IsNothing(R) Then _Tela_Pai.Icone_Cliente.Style = R
            _Tela_Pai.Icone_Cliente.ToolTip = "Funcionário"
        End If
        ' Runs for every type, including letters that matched none of the branches above.
        _Tela_Pai.Habilita_Campos_Por_Tipo()

    End Sub

    Public Sub Oculta_Icones_IBGE()

        ' Both icons are managed only when the configuration shows city and state. Each is shrunk
        ' to zero width and zero margin, and faded out, so it takes no space.
        If Not Tela_Pai.Controlador_Cli_For.Configuracao.MOSTRAR_CIDADE_ESTADO Then Exit Sub

        IBGE_Atencao.Width = 0
        Extensoes_Opacidade.Ocultar(IBGE_Atencao, 200, 0, Nothing,
            True)
        IBGE_Atencao.Margin = New Thickness(0)
        IBGE_OK.Width = 0
        IBGE_OK.Margin = New Thickness(0)
        Extensoes_Opacidade.Ocultar(IBGE_OK, 200, 0, Nothing,
            True)

    End Sub

    Public Sub Exibe_Icone_IBGE_Ok()

        ' Collapses the attention icon and gives the OK icon 18 units of width with a small left
        ' margin before fading it in.
        If Not Tela_Pai.Controlador_Cli_For.Configuracao.MOSTRAR_CIDADE_ESTADO Then Exit Sub

        IBGE_Atencao.Width = 0
        Extensoes_Opacidade.Ocultar(IBGE_Atencao, 200, 0, Nothing,
            True)
        IBGE_Atencao.Margin = New Thickness(0)
        IBGE_Atencao.Visibility = Windows.Visibility.Collapsed
        IBGE_OK.Width = 18
        IBGE_OK.Visibility = Windows.Visibility.Hidden
        Extensoes_Opacidade.Exibir(IBGE_OK, 200, 0, Nothing,
            True)

        IBGE_OK.Margin = New Thickness(3, 0, 0, 0)

    End Sub

    Public Sub Exibe_Icone_IBGE_Atencao()

        ' Mirror of Exibe_Icone_IBGE_Ok. Unlike it, this method does not check
        ' MOSTRAR_CIDADE_ESTADO, so it runs whatever that setting is.
        IBGE_OK.Width = 0
        Extensoes_Opacidade.Ocultar(IBGE_OK, 200, 0, Nothing, True)
        IBGE_OK.Margin = New Thickness(0)
        IBGE_OK.Visibility = Windows.Visibility.Collapsed
        IBGE_Atencao.Width = 18
        Extensoes_Opacidade.Exibir(IBGE_Atencao, 200, 0, Nothing, True)
        IBGE_Atencao.Visibility = Windows.Visibility.Visible
        IBGE_Atencao.Margin = New Thickness(3, 0, 0, 0)

    End Sub

    ''' <summary>
    ''' Colours the left border of the SPC mark by the record's credit restriction (Status_SPC): red when it has a
    ''' restriction (1), yellow while it awaits analysis (2), green when it has none.
    ''' </summary>
    Public Sub Cores_Dos_Icones_Esquerdos()

        Dim Cor As Brush
        ' Status_SPC values other than 1 and 2, including 0, give green. The 3-unit border is
        ' drawn on the left side only.
        Select Case Tela_Pai.Controlador_Cli_For.Linha.Status_SPC
            Case 1 : Cor = Brushes.Red
            Case 2 : Cor = Brushes.Gold
            Case Else : Cor = Brushes.Green
        End Select
        SPC.BorderBrush = Cor
        SPC.BorderThickness = New Thickness(3, 0, 0, 0)

    End Sub

    Public Sub VerificarCodigoIBGE()

        ' The city controller looks up the city and state as typed in the boxes and exposes the
        ' IBGE code and the city Ordem it found.
        Tela_Pai.Controlador_Cli_For.Controlador_Cidade_Cadastrais.VerificaCodigoIBGE((Cidade.Text), (Estado.Text))
        Dim Codigo_Ibge As String = Tela_Pai.Controlador_Cli_For.Controlador_Cidade_Cadastrais.Codigo_Cidade_IBGE
        ' An IBGE code of 0 or Nothing means the city was not matched, so the attention icon is
        ' shown; any other code shows the OK icon.
        If Codigo_Ibge = 0 Or Codigo_Ibge Is Nothing Then
            Exibe_Icone_IBGE_Atencao()
        Else
            Exibe_Icone_IBGE_Ok()
        End If

        'finalmente grava a ordem da cidade
        Tela_Pai.Controlador_Cli_For.Linha.Ordem_Cidade = Tela_Pai.Controlador_Cli_For.Controlador_Cidade_Cadastrais.Ordem_Cidade

    End Sub

    Private Sub Cidade_PreviewKeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Cidade.PreviewKeyDown

        ' The Down-arrow city search exists only with Corporate and only when the branch enables
        ' Busca_Cidade_SetaBaixo.
        If Ambiente.Seguranca.Habilita_Corporate = False Then Exit Sub
        If e.Key = Key.Down Then

            If Not Ambiente.Filial_Atual.Instancia.Busca_Cidade_SetaBaixo Then Exit Sub

            ' The search lists only cities with Ordem above 0 and a non-empty name, starts from
            ' the text already typed and returns the choice into Cidade.
            Tela_Pai.Busca_Cidades = New Tela_Busca_Basicos(Of Cidades, Cidades)(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Cidades - Busca", Estado, Nothing, Cidade.Text, Nothing, Function(A) A.Ordem > 0 And A.Cidade <> "",
                                                                                  {"Cidade", "UF", "Ordem"}, "Cidade", {"Cidade", "Estado"}, {300, 100}, New Thickness(200, 50, 200, 50), Cidade,
                                                                                  False, False, Nothing, Nothing, Ambiente.Estilo_Borda_Fundo_Modulos.Nenhum, 0, True, True, True, "", Nothing, S9DbContext.Modelo_Base.Principal, Nothing)
        End If
    End Sub

    Private Sub Cidade_LostFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles Cidade.LostFocus

        ' "exterior" in any mix of case is stored as "EXTERIOR".
        If Cidade.Text.ToLower = "exterior" Then Cidade.Text = Cidade.Text.ToUpper

        ' When the configuration requires a registered city, the typed name goes to the controller
        ' for that check. The IBGE check runs in every case.
        If Tela_Pai.Controlador_Cli_For.Configuracao.OBRIGA_CIDADE_CADASTRADA Then

            Tela_Pai.Controlador_Cli_For.Cidade = Cidade.Text
            Tela_Pai.Controlador_Cli_For.VerificaCidadeCadastrada()

        End If

        VerificarCodigoIBGE()

    End Sub

    Private Sub Estado_LostFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles Estado.LostFocus

        'Procede a verificação do IBGE
        'Caso esteja certo, o ícone ficará verde, caso esteja errado, o ícone ficará amarelo
        VerificarCodigoIBGE()

    End Sub

    Private Sub RG_PreviewTextInput(sender As Object, e As System.Windows.Input.TextCompositionEventArgs) Handles RG.PreviewTextInput

        If Verifica_Tecla_Integer(CChar(e.Text), False) = "" Then
            e.Handled = True
        End If

    End Sub

    Private Sub Botao_Vai_Para_Web_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Botao_Vai_Para_Web.Click

        Process.Start("http://www.receita.fazenda.gov.br/pessoajuridica/cnpj/cnpjreva/cnpjreva_solicitacao.asp")

    End Sub

    Private Sub CNPJ_LostFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles CNPJ.LostFocus

        Dim Config As Classe_Cli_For_Configuracoes = Tela_Pai.Controlador_Cli_For.Configuracao

        ' Limpa_CPF_CNPJ strips the record's CNPJ down to a cleaned form. A blank result skips the
        ' duplicate search.
        Dim Cnpj_Limpo As String = Manuseio_Strings.Limpa_CPF_CNPJ(Tela_Pai.Controlador_Cli_For.Linha.CNPJ, True)

        If Cnpj_Limpo <> "" Then

            Dim db = Tela_Pai.Controlador_Cli_For.Contexto_Lista.Set(Of Cli_For)()

            ' Matches other records whose stored CNPJ equals either the cleaned or the raw form,
            ' leaving out the current code and codes of 0 or less.
            Dim Codigos = (From Cliente In db
                          Where (Cliente.CNPJ = Cnpj_Limpo Or Cliente.CNPJ = Tela_Pai.Controlador_Cli_For.Linha.CNPJ) And
                          (Cliente.Codigo <> Tela_Pai.Controlador_Cli_For.Linha.Codigo) And
                          (Cliente.Codigo > 0)
                          Select Cliente.Codigo)

            ' Count and FirstOrDefault each run the query against the database. The warning names
            ' the first matching code found.
            If Codigos.Count > 0 Then
                Dim Cod As Int64 = Codigos.FirstOrDefault

                If Not IsNothing(Cod) Then

                    Dim mensagem As String = "O CNPJ informado já está em uso pelo código " & Cod & " e a tela está configurada para não permitir gravar repetido. Favor corrigir."

                    CNPJ.Mensagem_Atencao = mensagem

                End If

            End If

        End If

    End Sub


    Private Sub Cliente_Balcao_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles Cliente_Balcao.Checked

        ' The parent screen is passed as a UIElement to Limpa_Mensagens_Erro, and the reference is
        ' cast back into Tela_Pai afterwards.
        Dim A As UIElement = Tela_Pai
        Limpa_Mensagens_Erro(A)
        Tela_Pai = CType(A, Tela_Cli_For)

    End Sub

End Class
