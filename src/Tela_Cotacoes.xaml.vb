' A WPF screen for recording exchange-rate quotations (cotações) per currency and date, driven by
' a Classe_Cotacoes controller that serves as the DataContext and holds the current row. Choosing
' a currency and a date triggers Buscar_Cotacao, which loads an existing quotation or leaves the
' entry as a new one. A DirtyChecker watches the Tela_Em_Si container and enables B_Gravar only
' while there are unsaved changes. Loading, resetting and saving pause the checker or restart it
' to take a new baseline, so that programmatic changes do not count as edits. Saving and deleting
' check user permissions first and then write operation logs, plus a detailed before/after log
' when the branch (filial) asks for it.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Public Class Tela_Cotacoes
    ''' <summary>
    ''' Passed to the help lookup and to every log call, so this screen is identified the same way
    ''' in both.
    ''' </summary>
    Public Property Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.Tela_Cotacoes
    Private WithEvents _Controlador_Cotacoes As Classe_Cotacoes
    ''' <summary>
    ''' Its Container is set in the constructor, and it only tracks changes after Start;
    ''' DirtyChanged drives B_Gravar.IsEnabled.
    ''' </summary>
    Private WithEvents _DChecker As New S9_DirtyChecker.DirtyChecker

    Sub New()
        MyBase.New()
        InitializeComponent()
        ' The controller must exist before DataContext is assigned so the bindings resolve against
        ' it; InitializeComponent comes first because the named controls are created there.
        _Controlador_Cotacoes = New Classe_Cotacoes
        _DChecker.Container = Tela_Em_Si
        Me.DataContext = _Controlador_Cotacoes
        ' The total is copied once at construction; nothing in this class refreshes it after saves
        ' or deletions.
        Total_Geral.Text = _Controlador_Cotacoes.Total_Registros
    End Sub

    Private Sub Tela_Cotacoes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Key events that come from a Dialogo or from the currency search screen are left alone,
        ' so those overlays keep Escape, F2 and the other keys for themselves.
        If Not TypeOf e.OriginalSource Is UIElement Then Exit Sub
        If Arvore_Visual.Localiza_Visual_Parent(Of Dialogo)(CType(e.OriginalSource, UIElement), Nothing) IsNot Nothing Then Exit Sub
        If Arvore_Visual.Localiza_Visual_Parent(Of Tela_Busca_Basicos(Of Moedas, Moedas))(CType(e.OriginalSource, DependencyObject), Nothing) IsNot Nothing Then Exit Sub

        ' Handled is set up front and reset in Case Else, so only the shortcuts below stop the
        ' event and every other key keeps routing normally.
        e.Handled = True
        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Key.F2
                If B_Gravar.IsEnabled Then
                    ' Moving focus to the button first makes the field being edited lose focus, so
                    ' its LostFocus handlers (such as Moeda_LostFocus pushing its binding) run
                    ' before the save.
                    B_Gravar.Focus()
                    B_Gravar.Gravar(False)
                End If
            Case Key.F5
                If B_Novo.IsEnabled Then B_Novo_Click()
            Case Key.Escape
                Botoes_Controle_Tela.Fechar()
            Case Else : e.Handled = False
        End Select
    End Sub

    Private Sub Tela_Cotacoes_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire again when the screen is re-added to the visual tree; the per-instance
        ' static flag keeps focus setup and the dirty baseline to the first load only.
        Static _Carregado As Boolean = False

        If _Carregado Then Exit Sub
        _Carregado = True

        Moeda.Focus()

        ' Started after the initial bindings are in place, so the loaded values become the clean
        ' baseline.
        _DChecker.Start()
    End Sub

    Private Sub Moeda_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Moeda.Clicou_Lupa
        ' The filter passes only currencies whose Codigo is above 1, so codes 0 and 1 never appear
        ' in the search.
        _Controlador_Cotacoes.Detalhe_Moeda.Selecionar(Tela_Raiz, Tela_Em_Si, "Moedas - Busca", Moeda, Nothing, Moeda.Text, Nothing, Function(C) C.Codigo > 1,
                            New String() {"Nome", "Codigo", "Ordem"}, "", New String() {"Nome", "Código"}, New Double() {180, 90},
                            New Thickness(10, 45, 10, 45), Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, ""
            )
    End Sub

    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        ' Closing is cancelled when the user declines to discard unsaved changes.
        e.Cancelar = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)
    End Sub

    Private Sub Expander_Cadastrados_Antes_Expandir(d As Object, e As Antes_ExpandirEventArgs) Handles Expander_Cadastrados.Antes_Expandir

        ' The history list can open only once a currency value is set, meaning Valor_Salvar is
        ' neither Nothing nor 0.
        If _Controlador_Cotacoes.Detalhe_Moeda.Valor_Salvar IsNot Nothing AndAlso _Controlador_Cotacoes.Detalhe_Moeda.Valor_Salvar <> 0 Then Exit Sub

        e.Cancelar = True
        Moeda.Mensagem_Atencao = "Preencha o campo Moeda com valor superior a 1."

        Dim _Dialogo As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", "Preencha o campo 'Moeda' para ver suas últimas cotações.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, False, "", True, False)
        ' Focus returns to Moeda only after the user dismisses the dialog; setting it earlier
        ' would be taken over by the dialog.
        AddHandler _Dialogo.Dialogo_Concluido, Sub()
                                                   Moeda.Focus()
                                               End Sub
    End Sub

    Private Sub Expander_Cadastrados_Collapsed(sender As Object, e As RoutedEventArgs) Handles Expander_Cadastrados.Collapsed
        Moeda.Focus()
    End Sub

    Private Sub Expander_Cadastrados_Expanded(sender As Object, e As RoutedEventArgs) Handles Expander_Cadastrados.Expanded
        ' Expanding the list is what loads the latest quotations for the chosen currency.
        Pesquisar_Ultimas()
    End Sub

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Dim _Campo As Object = Nothing
        Dim _Msg As String
        Dim _Dialogo As Dialogo
        Dim _Alterando As Boolean
        Dim _Grava_Detalhado As Boolean
        Dim _Log_Detalhado As Funcoes_Util_Dados.Log_Detalhado
        Dim _Descricao As String

        Try
            ' True when the row has Ordem 0, meaning it has not been saved yet. This flag picks
            ' the Cadastrar permission and the "Gravou um novo registro" log text; an existing row
            ' uses Editar.
            _Alterando = _Controlador_Cotacoes.Linha.Ordem = 0
            ' When the permission is missing, Ocorreu_Erro is set so B_Gravar treats the save as
            ' failed.
            If Not Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Cotacoes", If(_Alterando, Seguranca.Classe_Segurancas.Tipo_Funcao.Cadastrar, Seguranca.Classe_Segurancas.Tipo_Funcao.Editar), B_Gravar, "", True) Then
                e.Ocorreu_Erro = True
                Exit Sub
            End If

            ' Detailed logging applies only to rows that already exist (Ordem > 0) and only when
            ' the branch setting is on; a new row has no previous values to compare.
            _Grava_Detalhado = Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado And _Controlador_Cotacoes.Linha.Ordem > 0

            _Log_Detalhado = New Funcoes_Util_Dados.Log_Detalhado

            ' Old values must be captured from the change tracker before Gravar_Linha, because the
            ' save replaces them.
            If _Grava_Detalhado Then _Log_Detalhado.Registrar_Valores_Antigos(_Controlador_Cotacoes.Linha, _Controlador_Cotacoes.Contexto_Linha.ChangeTracker)

            _Controlador_Cotacoes.Gravar_Linha()

            Cotacao.Mensagem_Atencao = ""
            ' Restarting takes the saved state as the new clean baseline, which disables B_Gravar
            ' through DirtyChanged.
            _DChecker.Start()
            B_Novo.Focus()

            If Ambiente.Filial_Atual.Instancia.Gravar_Log Then
                _Descricao = CStr(IIf(_Alterando, "Gravou um novo registro", "Alterou um registro"))
                Grava_Log(_Descricao & " - Ordem " & _Controlador_Cotacoes.Linha.Ordem, "Data - " & _Controlador_Cotacoes.Linha.Data, Funcoes_Util_Dados.Tipo_Log.Cadastro_alterado)
            End If

            If _Grava_Detalhado Then
                Dim _Comparar_Items = New List(Of Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log)

                ' Only the Cotacao and Data fields are compared in the detailed log.
                _Comparar_Items.Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Cotacao", .Nome_Campo_Apresentar = "Cotação"})
                _Comparar_Items.Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Data", .Nome_Campo_Apresentar = "Data"})
                _Log_Detalhado.Gravar_Log_Detalhado(Funcoes_Util_Dados.Modulo_Log.Cadastros_Fixos,
                                                        Tela_Enum,
                                                        _Comparar_Items, " Registro " & _Controlador_Cotacoes.Detalhe_Moeda.Valor_Detalhe
            )
            End If

            _Msg = "Gravou cotação da moeda " & _Controlador_Cotacoes.Linha.Ordem_Moeda & " para o dia " & _Controlador_Cotacoes.Linha.Data
            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Cadastro, S9_Classe_Dados.Util.Log.[Enum].Telas.Cotacao, S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Inserir, _Msg)

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True
            ' The field name in the exception selects which control gets the message and focus. An
            ' unrecognised name leaves without a dialog, although Ocorreu_Erro is already set.
            Select Case ex.Nome_Campo
                Case "Moeda" : _Campo = Moeda
                Case "Data" : _Campo = Data
                Case Else : Exit Sub
            End Select
            ' _Campo is typed Object, so Mensagem_Erro and Focus are resolved at run time on
            ' whichever control was chosen above.
            _Campo.Mensagem_Erro = ex.Message
            _Dialogo = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, False, "", True, False)
            AddHandler _Dialogo.Dialogo_Concluido, Sub() _Campo.Focus()
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            e.Ocorreu_Erro = True
            ' Unlike the required-field case, the name here is "Cotação" with its accent, and the
            ' control gets a warning rather than an error message.
            Select Case ex.Nome_Campo
                Case "Moeda" : _Campo = Moeda
                Case "Cotação" : _Campo = Cotacao
                Case Else : Exit Sub
            End Select
            _Campo.Mensagem_Atencao = ex.Message
            _Dialogo = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, False, "", True, False)
            AddHandler _Dialogo.Dialogo_Concluido, Sub() _Campo.Focus()
        Catch ex As JaltaRio_Classe_Dados.Excecoes.Chave_Duplicada
            e.Ocorreu_Erro = True
            _Dialogo = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Frase_Geral_Codigo, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Moeda, False, "", True, False)
        Catch ex As Exception
            e.Ocorreu_Erro = True
            _Dialogo = New Dialogo(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, False, "", True, False)
        End Try
    End Sub

    Private Sub B_Novo_Click() Handles B_Novo.Click
        ' Starting a new entry first asks the user to discard pending changes; declining leaves
        ' the current row untouched.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
            Exit Sub
        End If

        ' Paused so that clearing messages and replacing the row are not seen as user edits.
        _DChecker.Pausado = True

        Funcoes.Limpa_Mensagens_Erro(Me)

        _Controlador_Cotacoes.Nova_Linha()
        ' Resetting the last currency makes the next Moeda_LostFocus search again even if the same
        ' code is typed.
        _Ultima_Moeda = 0

        Moeda.IsEnabled = True
        Data.IsEnabled = True
        Cotacao.IsEnabled = True

        If Expander_Cadastrados.IsExpanded Then Expander_Cadastrados.IsExpanded = False
        Moeda.Focus()

        ' Clearing and then reassigning DataContext forces every binding to re-read from the
        ' controller, picking up the new Linha.
        Me.DataContext = Nothing

        Me.DataContext = _Controlador_Cotacoes

        ' Takes the blank row as the baseline, so B_Gravar stays disabled until the user types
        ' something.
        _DChecker.Start()
    End Sub

    Private Sub Tela_Cotacoes_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        ' A resize collapses the history list, which also moves focus back to Moeda through the
        ' Collapsed handler.
        If Expander_Cadastrados.IsExpanded Then Expander_Cadastrados.IsExpanded = False
    End Sub

    Private Sub Data_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Data.Data_Selecionada_Changed
        ' Per-instance memory of the last date searched. B_Novo_Click does not reset it, so
        ' picking the same date again after a reset does not search.
        Static _Ultima_Data As Date?

        ' The picker's value is pushed into the bound row before searching, so the row holds the
        ' chosen date.
        Data.GetBindingExpression(JaltaRioDatePicker.Data_SelecionadaProperty).UpdateSource()

        ' With Nullable dates, a comparison involving Nothing gives Nothing, which If treats as
        ' False. For example, the first selection, when _Ultima_Data is Nothing, always goes on to
        ' search.
        If _Ultima_Data = Data.Data_Selecionada Then Exit Sub

        _Ultima_Data = Data.Data_Selecionada

        Buscar_Cotacao()
    End Sub

    Private _Ultima_Moeda As Integer = 0

    Private Sub Moeda_LostFocus(sender As Object, e As RoutedEventArgs) Handles Moeda.LostFocus
        ' The typed code is pushed through the binding first, so Detalhe_Moeda.Valor_Salvar
        ' reflects it before the comparison below.
        Moeda.GetBindingExpression(TextBox.TextProperty).UpdateSource()

        If Not IsNumeric(Moeda.Text) Then Exit Sub
        ' Leaving the field without changing the currency does not repeat the search.
        If _Ultima_Moeda = _Controlador_Cotacoes.Detalhe_Moeda.Valor_Salvar Then Exit Sub


        _Ultima_Moeda = _Controlador_Cotacoes.Detalhe_Moeda.Valor_Salvar

        Buscar_Cotacao()
    End Sub

    Private Sub Cotacao_Valor_Changed(sender As Object, e As RoutedEventArgs) Handles Cotacao.Valor_Changed
        Cotacao.Mensagem_Atencao = ""
    End Sub

    Private Sub B_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar.Click
        ' Deleting needs the Excluir permission; without it nothing happens.
        If Not Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Cotacoes", Seguranca.Classe_Segurancas.Tipo_Funcao.Excluir, B_Apagar, "", True) Then Exit Sub

        ' The buttons are "Sim" and "Não", and "Não" is given as the default choice.
        Dim _DIG = New Dialogo(Tela_Raiz, Tela_Em_Si, "Apagar", "Deseja apagar esse registro?", New String() {"Sim", "Não"},
                                New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, False, "", True, False
        )
        AddHandler _DIG.Dialogo_Concluido, Sub(d, args)
                                               If d.Botao_Selecionado = "Não" Then
                                                   B_Apagar.Focus()
                                                   Exit Sub
                                               End If

                                               Try
                                                   Dim _Dados As String 'para mensagem
                                                   Dim _Chave_Detalhe As Object 'para mensagem

                                                   ' The description and key text are read before
                                                   ' Apagar_Linha so the log describes the row being
                                                   ' removed.
                                                   _Dados = Format(_Controlador_Cotacoes.Linha.Data, "dd/MM/yyyy") & " - " &
                                                   _Controlador_Cotacoes.Linha.Cotacao

                                                   _Chave_Detalhe = _Controlador_Cotacoes.Detalhe_Moeda.Valor_Chave & " - " & _Controlador_Cotacoes.Detalhe_Moeda.Valor_Detalhe

                                                   _Controlador_Cotacoes.Apagar_Linha()
                                                   Grava_Log("Apagou registro: " & _Dados, _Chave_Detalhe, Funcoes_Util_Dados.Tipo_Log.Cadastro_apagado)

                                                   ' Restarting the checker before B_Novo_Click means
                                                   ' the discard confirmation there finds nothing
                                                   ' pending and does not ask.
                                                   _DChecker.Start()
                                                   B_Novo_Click()

                                               Catch ex As JaltaRio_Classe_Dados.Excecoes.Falha_Insercao
                                                   Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing,
                                                    Moeda, Nothing, "", TextAlignment.Center, False, True, False)

                                               Catch ex As JaltaRio_Classe_Dados.Excecoes.Falha_Exclusao
                                                   Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Mensagem_Geral, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing,
                                                    B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)
                                               Catch ex As Exception
                                                   Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)
                                               End Try
                                           End Sub
    End Sub

    Private Sub B_Ajuda_Cotacoes_Click(sender As Object, e As RoutedEventArgs) Handles B_Ajuda_Cotacoes.Click
        ' A single popup is kept per screen instance; a new one is created only when none exists
        ' or the previous one is closed, so repeated clicks do not stack popups.
        Static _Ajuda As Ajuda_Cotacoes
        If _Ajuda Is Nothing OrElse _Ajuda.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _Ajuda = New Ajuda_Cotacoes
            _Ajuda.Mostrar(Me, B_Ajuda_Cotacoes, Nothing)
        End If
    End Sub

    Private Sub ListBox_Cadastrados_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ListBox_Cadastrados.SelectionChanged
        If ListBox_Cadastrados.SelectedItem Is Nothing Then Exit Sub

        Dim _Selecionado As Cotacoes = CType(ListBox_Cadastrados.SelectedItem, Cotacoes)

        ' The record is loaded by setting the picker's date, which goes through
        ' Data_Data_Selecionada_Changed and Buscar_Cotacao rather than loading the item directly.
        Data.Data_Selecionada = _Selecionado.Data
    End Sub

#Region "Métodos"

    ''' <summary>
    ''' Looks up the quotation for the current currency and the picked date, and chooses the
    ''' dirty-tracking outcome from the result.
    ''' </summary>
    Private Sub Buscar_Cotacao()
        Cotacao.Mensagem_Atencao = ""

        ' Without a date there is nothing to look up.
        If Data.Data_Selecionada Is Nothing Then Exit Sub

        _DChecker.Pausado = True
        ' The checker stays paused while Acha1 may replace the row, so loaded values do not count
        ' as edits.
        If _Controlador_Cotacoes.Acha1(CDate(Data.Data_Selecionada)) Then
            ' A found record becomes the new clean baseline.
            _DChecker.Start()
            If Ambiente.Filial_Atual.Instancia.Gravar_Log Then
                Grava_Log("Buscou um registro - Ordem " & _Controlador_Cotacoes.Linha.Ordem, "Data - " & _Controlador_Cotacoes.Linha.Data,
                        Funcoes_Util_Dados.Tipo_Log.Cadastro_localizado
                )
            End If
        Else
            ' When nothing is found, tracking resumes without a new baseline, so the currency and
            ' date already entered still count as changes and saving stays possible.
            _DChecker.Pausado = False
        End If
    End Sub

    ''' <summary>
    ''' Called from the Expanded handler without waiting; the query runs on a thread-pool thread so
    ''' the screen stays responsive.
    ''' </summary>
    Private Async Sub Pesquisar_Ultimas()
        Await Task.Run(Sub() _Controlador_Cotacoes.Pesquisar_Ultimas())
    End Sub

    Sub Grava_Log(ByVal Descricao As String, Detalhe_String As String, Tipo As Funcoes_Util_Dados.Tipo_Log)

        ' The current row's Cotacao is converted to Double and logged with every entry, along with
        ' the current branch's Ordem.
        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Cadastros_Fixos,
                                      Tela_Enum, Tipo, Funcoes_Util_Dados.Nivel_Log.Operacao, Descricao, 0, CDbl(_Controlador_Cotacoes.Linha.Cotacao),
                            Detalhe_String, Ambiente.Filial_Atual.Instancia.Ordem, 0, False
        )
    End Sub

#End Region

End Class
