' Provides the WPF editing screen for sales goal records (Meta_Venda), covering their filial and
' period header, description, and the list of per-employee goals. Configura must run first: it
' takes the host search screen and its Classe_Meta_Vendas controller, which every other method
' reaches through _Tela_Busca or Controlador, and starts a DirtyChecker over Grid_Host_Meta.
' Loading a record (Editar, the side list, or a filial-and-period lookup) pauses the checker while
' data is replaced and restarts it afterwards, and the checker's DirtyChanged event is what
' enables the save button. Saving, deleting and copying go through the controller, then write
' plain and detailed logs, then show results in Dialogo overlays placed on Tela_Raiz_Meta and
' Tela_Em_Si_Meta. The per-employee sub-screens are created fresh on each open and hold this
' screen as Tela_Pai so they can call back into it.
Imports System.ComponentModel
Imports System.Data.Entity
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Automation
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Classe_Dados.Util.Log.[Enum]
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Seguranca
Imports S9_Utilitarios_Dados
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado

Partial Public Class Tela_Meta_Vendas
    Inherits UserControl
    Implements ITela_Edicao_Local

#Region "Propriedades"

    ''' <summary>
    ''' Identifies this screen both to the help file opened on F1 and as the origin recorded in
    ''' every log entry written here.
    ''' </summary>
    Public Property Tela_Enum As Tela_Origem_Logs = Tela_Origem_Logs.Metas_de_Vendas
    Private _Editando As Boolean
    Private _Espera_Circular As New Espera_Circular
    Private _Espera_Circular_Editar As Espera_Circular
    Private _UC_Novo_Meta_Funcionario As UC_Meta_Vendas_Nova_Meta
    Private _UC_Meta_Vendas_Editar_Metas As UC_Meta_Vendas_Editar_Metas
    Private WithEvents _Pesquisa_Meta As Tela_Busca_Simples(Of S9DbContext, Meta_Venda, Meta_Venda, Classe_Meta_Vendas, Tela_Meta_Vendas)
    Public WithEvents Controlador As Classe_Meta_Vendas
    Private WithEvents _Dlg_Copiar As S9_Funcoes.Dialogo
    Private WithEvents _DChecker As DirtyChecker
    ''' <summary>
    ''' Filial key (Detalhe_Filial.Valor_Salvar) used by the last automatic lookup in
    ''' LostFocus_Pesquisa; Novo resets it to 0 so the next filial chosen always triggers a new
    ''' lookup.
    ''' </summary>
    Dim Valor_Filial As Long = 0

    Private _Inicio As DateTime
    Private _Fim As DateTime
    ''' <summary>
    ''' Host search screen handed in by Configura; Editar, Novo, saving and closing all dereference
    ''' it, so none of them work before Configura has run.
    ''' </summary>
    Private _Tela_Busca As Tela_Busca_Simples(Of S9DbContext, Meta_Venda, Meta_Venda, Classe_Meta_Vendas, Tela_Meta_Vendas)

    Public ReadOnly Property Tela_Pai As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Meta_Venda, S9_Classe_Dados.Meta_Venda, S9_Classes.Classe_Meta_Vendas, S9_Telas.Tela_Meta_Vendas)
        Get
            Return _Tela_Busca
        End Get
    End Property

#End Region

#Region "Construtor & Configuração"

    ''' <summary>
    ''' The controller is taken from the host before DataContext is set, so the bindings that point
    ''' into Controlador find it on their first evaluation.
    ''' </summary>
    Public Sub Configura(Tela_Pai As Tela_Busca_Simples) Implements ITela_Edicao_Local.Configura
        _Tela_Busca = Tela_Pai
        _Controlador = _Tela_Busca.Controlador
        ' The screen's boxes are bound to its controller (Controlador.Linha, Controlador.Periodo_Inicio ...).
        DataContext = Me

        Filial.Focus()

        ' A new checker is created on each call and scoped to Grid_Host_Meta, so only changes to
        ' controls inside that grid count as unsaved changes.
        _DChecker = New DirtyChecker
        _DChecker.Container = Grid_Host_Meta
    End Sub

#End Region

#Region "Métodos Públicos"

#Region "Editar"
    ''' <summary>
    ''' Async Sub with no Await: the method returns as soon as both tasks are scheduled. The record
    ''' lookup (Acha1) runs on a thread-pool thread, and all UI work is pushed back to the
    ''' dispatcher, either through BeginInvoke or through the continuation bound to the
    ''' synchronization context that was current when Editar was called.
    ''' </summary>
    Public Async Sub Editar(Valor_Localizar As Object, Optional Volta_Primeira_Aba As Boolean = True, Optional Procura_Codigo As Object = 0, Optional Usar_Ordem As Boolean = False) Implements ITela_Edicao_Local.Editar

        Dim Task_Update_Tela = Task.Factory.StartNew(Sub()

                                                         If _Tela_Busca.Controlador.Acha1(Valor_Localizar, Usar_Ordem, _Inicio, _Fim) = False Then

                                                             ' The lookup thread cannot touch UI controls, so the
                                                             ' "not found" handling is marshalled onto the
                                                             ' dispatcher.
                                                             Dispatcher.BeginInvoke(New UiCallback(Sub()

                                                                                                       ' A zero Procura_Codigo means the caller expects the
                                                                                                       ' record to exist, so a miss clears the form to a
                                                                                                       ' new line and tells the user. A non-zero value
                                                                                                       ' suppresses both steps.
                                                                                                       If Procura_Codigo = 0 Then

                                                                                                           _Tela_Busca.Controlador.Nova_Linha()
                                                                                                           Dialogo_Modal.Mostrar("Atenção", "O registro não foi encontrado.", B_Voltar_Meta)

                                                                                                       End If

                                                                                                   End Sub))
                                                         End If
                                                     End Sub)


        ' Runs on the UI thread once the lookup finishes, whether it succeeded or threw.
        Dim Task_Continuation = Task_Update_Tela.ContinueWith(Sub(Tarefa As Task)

                                                                  ' On failure the side list is re-enabled and the
                                                                  ' checker unpaused, because the caller may have
                                                                  ' paused it before moving; the base exception's
                                                                  ' message is shown instead of the AggregateException
                                                                  ' wrapper.
                                                                  If Tarefa.IsFaulted Then
                                                                      Busca_Lateral.IsEnabled = True
                                                                      _DChecker.Pausado = False
                                                                      Dialogo.Exibir(Tela_Raiz_Meta, Tela_Em_Si_Meta, "Erro", Tarefa.Exception.GetBaseException().Message, Nothing, Nothing, False, , , , B_Voltar_Meta)
                                                                      Exit Sub
                                                                  End If

                                                                  ' A screen with no Parent is not in the visual tree
                                                                  ' yet, so the host is asked to display it.
                                                                  If IsNothing(Me.Parent) Then
                                                                      _Tela_Busca.Exibe_Tela_Edicao()
                                                                  End If

                                                                  _DChecker.Start()
                                                                  ' Header fields stay editable only while the loaded
                                                                  ' line is unsaved (Ordem = 0); a stored record keeps
                                                                  ' its filial and period fixed.
                                                                  AtivaInativaCabecalho(Controlador.Linha.Ordem = 0)

                                                                  Setar_Foco(Valor_Localizar)

                                                                  Busca_Lateral.IsEnabled = True

                                                              End Sub, TaskScheduler.FromCurrentSynchronizationContext)
    End Sub

    ''' <summary>
    ''' Returns False without touching the form when there is no host, or when Verificar_DChecker is
    ''' set and the user declines to discard unsaved changes. Otherwise it clears the form and
    ''' returns True.
    ''' </summary>
    Public Function Novo(Optional Verificar_DChecker As Boolean = False, Optional Novo_Codigo As Object = 0, Optional Ignorar_Foco As Boolean = False) As Boolean Implements ITela_Edicao_Local.Novo

        If IsNothing(_Tela_Busca) Then Return False

        If Verificar_DChecker Then
            If _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Meta, "Existem alterações não gravadas. Deseja sair assim mesmo?") = False Then
                Return False
            End If
        End If

        Busca_Lateral.Limpar()

        ' Only a zero Novo_Codigo creates a new line. The checker is paused around Nova_Linha so
        ' the bound fields refreshing to empty values are not counted as user edits, and it is
        ' restarted at the end.
        If Novo_Codigo = 0 Then
            _DChecker.Pausado = True
            _Tela_Busca.Controlador.Nova_Linha()
        End If

        ' Forgetting the last filial looked up makes the next filial the user picks trigger
        ' LostFocus_Pesquisa's lookup again, even if it is the same filial as before.
        Valor_Filial = 0

        AtivaInativaCabecalho(True)

        Funcoes.Limpa_Mensagens_Erro(Me)

        B_Gravar_Meta.Ocultar_Gravado()

        Setar_Foco(Novo_Codigo, Ignorar_Foco)

        If IsNothing(Me.Parent) Then
            _Tela_Busca.Exibe_Tela_Edicao()
        End If


        If Novo_Codigo = 0 Then
            _DChecker.Start()
        End If

        Return True

    End Function

    ''' <summary>
    ''' Chooses the first focused control from whether a record is being opened and the corporate
    ''' flag. For example, Procura_Codigo 5 with corporate enabled focuses Descricao, and without it
    ''' focuses B_Voltar_Meta. Procura_Codigo 0 with corporate enabled focuses Filial while the
    ''' header is editable, and otherwise Descricao.
    ''' </summary>
    Public Sub Setar_Foco(Optional Procura_Codigo As Object = 0, Optional Ignorar_Foco As Boolean = False) Implements ITela_Edicao_Local.Setar_Foco

        If Ignorar_Foco Then Exit Sub

        If Procura_Codigo > 0 Then

            If Ambiente.Seguranca.Habilita_Corporate Then
                Descricao.Focus()
            Else
                B_Voltar_Meta.Focus()
            End If
        Else
            If Ambiente.Seguranca.Habilita_Corporate Then
                If Filial.IsEnabled Then
                    Filial.Focus()
                Else
                    Descricao.Focus()
                End If
            Else
                B_Voltar_Meta.Focus()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Opens the filial picker with Periodo_Inicio passed alongside the search text, and Filial as
    ''' the control passed last.
    ''' </summary>
    Private Sub Filial_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Filial.Clicou_Lupa

        Dim Margem As Thickness

        _Tela_Busca.Controlador.Detalhe_Filial.Selecionar(Tela_Raiz_Meta, Tela_Em_Si_Meta, "Filiais - Busca", Periodo_Inicio, Nothing, Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Margem, Filial)

    End Sub

    Private Sub B_Novo_Meta_Click() Handles B_Novo_Meta.Click
        Novo(True)
    End Sub

    ''' <summary>
    ''' Closing the screen is cancelled when the user chooses to keep unsaved changes.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        e.Cancelar = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Meta, "Existem alterações não gravadas. Deseja sair assim mesmo?")
    End Sub

    ''' <summary>
    ''' Save pipeline: permission check, optional capture of old values, save of the header line,
    ''' then save of the per-employee list, then header lock, checker reset and logs. Setting
    ''' e.Ocorreu_Erro reports a failed save back to the save button.
    ''' </summary>
    Private Sub B_Gravar_Meta_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar_Meta.Valida_Gravacao

        Dim Mensagem_Retorno As String
        Dim Gravar_Log_Detalhado As Boolean
        Dim Novo_Metas As Boolean

        ' Control handed to the error dialog as Campo, which receives focus when the dialog
        ' closes. It stays B_Novo_Meta unless a validation error names a specific field.
        Dim Campo As Control = B_Novo_Meta

        Try

            Novo_Metas = (_Tela_Busca.Controlador.Linha.Ordem = 0)

            ' A new record (Ordem = 0) needs the Incluir permission and an existing one needs
            ' Salvar.
            If Not Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Meta_Vendas_Cadastro", If(Novo_Metas = True, Classe_Segurancas.Tipo_Funcao.Incluir, Classe_Segurancas.Tipo_Funcao.Salvar), B_Gravar_Meta) Then
                e.Ocorreu_Erro = True
                Exit Sub
            End If

            Funcoes.Limpa_Mensagens_Erro(Me)

            ' Detailed logging only applies to records that already exist, since a new one has no
            ' previous values to compare against.
            Gravar_Log_Detalhado = (Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado And Controlador.Linha.Ordem > 0)
            Dim Log_Detalhado As New Funcoes_Util_Dados.Log_Detalhado


            If Gravar_Log_Detalhado Then
                ' Old values must be captured before Gravar_Linha; after the save, the change
                ' tracker no longer holds the pre-edit state.
                Log_Detalhado.Registrar_Valores_Antigos(Controlador.Linha, Controlador.Contexto_Linha.ChangeTracker)
            End If

            _Tela_Busca.Controlador.Gravar_Linha()

            ' The employee-goal list is saved only after the header line, so a header validation
            ' exception stops the save before any list changes are written.
            _Tela_Busca.Controlador.Controlador_Meta_Funcionario.Gravar_Lista_Sync()

            ' Once saved, the record has an Ordem, so its filial and period are locked in the same
            ' way as when an existing record is loaded.
            AtivaInativaCabecalho(False)

            Controlador.HabilitaBotoesFuncionario = True
            Controlador.HabilitaBotaoCopiar = True

            ' Restarting the checker makes the saved values the new clean baseline, which disables
            ' the save button through DirtyChanged.
            _DChecker.Start()

            B_Novo_Meta.Focus()

            If Ambiente.Filial_Atual.Instancia.Gravar_Log Then
                Dim Descricao As String = If(Novo_Metas = True, "Gravou um novo registro", "Alterou um registro")

                Grava_Log(Descricao & " - " &
                          "Descrição " & Controlador.Linha.Descricao, Tipo_Log.Alteracao)
            End If

            If Gravar_Log_Detalhado Then

                Dim Detalhado_Comparar As New List(Of Classe_Detalhe_Valores_Comparar_Log)

                ' Only these three fields are compared in the detailed log; each entry pairs a
                ' property name with the label shown to users.
                Detalhado_Comparar.Add(New Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Descricao", .Nome_Campo_Apresentar = "Descrição"})
                Detalhado_Comparar.Add(New Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Periodo_Inicio", .Nome_Campo_Apresentar = "Período Início"})
                Detalhado_Comparar.Add(New Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Periodo_Fim", .Nome_Campo_Apresentar = "Período Fim"})

                Log_Detalhado.Gravar_Log_Detalhado(Funcoes_Util_Dados.Modulo_Log.Cadastros, Origem_Acao:=Tela_Enum, Valores_Verificar:=Detalhado_Comparar,
                                                   Complemento:=" Registro " & Controlador.Linha.Descricao)

            End If

            Mensagem_Retorno = ""

            If Novo_Metas Then

                Mensagem_Retorno = "Gravou Meta de Venda " & Me.Controlador.Linha.Descricao

                Log.Escrever(Modulo.Cadastro, Telas.Tela_Meta_Vendas, Acao_INTERMEDIARIO.Incluir, Mensagem_Retorno)
            Else

                Mensagem_Retorno = "Alterou Meta de Venda " & Me.Controlador.Linha.Descricao

                Log.Escrever(Modulo.Cadastro, Telas.Tela_Meta_Vendas, Acao_INTERMEDIARIO.Alterar, Mensagem_Retorno)

            End If

        Catch excecao As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco

            e.Ocorreu_Erro = True

            ' Moves the message onto the field the controller named, so the field shows an inline
            ' error and receives focus after the dialog. An unlisted name leaves Campo as
            ' B_Novo_Meta.
            Select Case excecao.Nome_Campo
                Case "Descrição"
                    Campo = Descricao
                    Descricao.Mensagem_Erro = excecao.Message
                Case "Filial"
                    Campo = Filial
                    Filial.Mensagem_Erro = excecao.Message
                Case "Data Inicial"
                    Campo = Periodo_Inicio
                    Periodo_Inicio.Mensagem_Erro = excecao.Message
                Case "Data Final"
                    Campo = Periodo_Fim
                    Periodo_Fim.Mensagem_Erro = excecao.Message
            End Select

            Dim _Dialog_Mensagem = New Dialogo(_Tela_Busca.Tela_Raiz,
                                               _Tela_Busca.Tela_Em_Si,
                                               "Atenção",
                                               excecao.Message,
                                               Nothing,
                                               Nothing,
                                               False,
                                               "",
                                               S9_Funcoes.Tamanhos_Dialogo_Modal.MEDIO,
                                               Nothing,
                                               Campo)

        Catch excecao As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            e.Ocorreu_Erro = True

            Select Case excecao.Nome_Campo
                Case "Data Inicial"
                    Campo = Periodo_Inicio
                    Periodo_Inicio.Mensagem_Erro = excecao.Message
                Case "Data Final"
                    Campo = Periodo_Fim
                    Periodo_Fim.Mensagem_Erro = excecao.Message
                ' A "Data Errada" (date-range) error is placed on the start date;
                ' Periodo_Fim_Data_Selecionada_Changed clears that message when the end date
                ' changes.
                Case "Data Errada"
                    Campo = Periodo_Inicio
                    Periodo_Inicio.Mensagem_Erro = excecao.Message
            End Select

            Dim _Dialog_Mensagem = New Dialogo(_Tela_Busca.Tela_Raiz,
                                               _Tela_Busca.Tela_Em_Si,
                                               "Atenção",
                                               excecao.Message,
                                               Nothing,
                                               Nothing,
                                               False,
                                               "",
                                               S9_Funcoes.Tamanhos_Dialogo_Modal.MEDIO,
                                               Nothing,
                                               Campo)
        Catch excecao As Exception
            e.Ocorreu_Erro = True
            Dim _Dialog_Mensagem = New Dialogo(_Tela_Busca.Tela_Raiz,
                                               _Tela_Busca.Tela_Em_Si,
                                               "Erro",
                                               excecao.Message,
                                               Nothing,
                                               Nothing,
                                               False,
                                               "",
                                               S9_Funcoes.Tamanhos_Dialogo_Modal.MEDIO,
                                               Nothing,
                                               Campo)
        End Try

    End Sub

    ''' <summary>
    ''' The save button is enabled exactly while the checker reports unsaved changes.
    ''' </summary>
    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged

        B_Gravar_Meta.IsEnabled = e.Dirty

    End Sub

    ''' <summary>
    ''' Leaves the screen only after the user confirms discarding unsaved changes.
    ''' </summary>
    Private Sub B_Voltar_Meta_Click() Handles B_Voltar_Meta.Click
        If _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Meta, "Existem alterações não gravadas. Deseja sair assim mesmo?") = False Then
            Exit Sub
        End If

        _Tela_Busca.Remove_Tela()
    End Sub

    ''' <summary>
    ''' The sub-screen is shown before the controller creates the new employee line, which is linked
    ''' to the current goal's Ordem.
    ''' </summary>
    Private Sub B_Adicionar_Meta_Por_Func_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Meta_Por_Func.Click

        Insere_Tela_Meta_Funcionario()

        Controlador.Controlador_Meta_Funcionario.Nova_Linha(Controlador.Linha.Ordem)

    End Sub

    ''' <summary>
    ''' Editing requires exactly one selected row. Zero or several selected rows show a dialog that
    ''' returns focus to the edit button.
    ''' </summary>
    Private Sub B_Editar_Meta_Por_Func_Click(sender As Object, e As RoutedEventArgs) Handles B_Editar_Meta_Por_Func.Click

        If Lista_Meta_Por_Funcionario.SelectedItems.Count > 1 Then
            Dim Dlg = New Dialogo(Tela_Raiz_Meta, Tela_Em_Si_Meta, "Editar", "Selecione apenas uma meta por funcionário para editar.", , , , , , , B_Editar_Meta_Por_Func)

            Exit Sub
        End If

        If Lista_Meta_Por_Funcionario.SelectedItems.Count = 0 Then
            Dim Dlg = New Dialogo(Tela_Raiz_Meta, Tela_Em_Si_Meta, "Editar", "Selecione ao menos uma meta por funcionário para editar.", , , , , , , B_Editar_Meta_Por_Func)

            Exit Sub
        End If

        Dim Selecionado As View_Meta_Funcionarios = Lista_Meta_Por_Funcionario.SelectedValue

        ' Points the employee-goal controller at the selected row by Ordem before the sub-screen
        ' opens in edit mode.
        Controlador.Controlador_Meta_Funcionario.Acha1(Function(Meta_Funcionario As View_Meta_Funcionarios) Meta_Funcionario.Ordem = Selecionado.Ordem)

        Insere_Tela_Meta_Funcionario(True)

    End Sub

    Private Sub B_Apagar_Meta_Por_Func_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Meta_Por_Func.Click

        If Lista_Meta_Por_Funcionario.SelectedItems.Count = 0 Then
            Dim Dlg = New Dialogo(Tela_Raiz_Meta, Tela_Em_Si_Meta, "Remover", "Selecione ao menos uma meta para remover.", , , , , , , B_Apagar_Meta_Por_Func)

            Exit Sub
        End If

        ' The selected rows are copied into a list now and handed to the dialog as its extra
        ' parameter, so the handler deletes exactly what was selected when the user was asked.
        Dim Registros_Selecionados As New List(Of View_Meta_Funcionarios)

        Registros_Selecionados.AddRange(From L In Lista_Meta_Por_Funcionario.SelectedItems Select Meta = CType(L, View_Meta_Funcionarios) Select Meta)

        _DChecker.Forcar_Carregar()

        Dim _Dlg = New Dialogo(Tela_Raiz_Meta, Tela_Em_Si_Meta, "Remover",
                             "Deseja realmente remover do banco de dados a(s) meta(s) selecionada(s)?",
                             {"Sim", "Não"},
                         {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", S9_Funcoes.Tamanhos_Dialogo_Modal.MEDIO,
                         Registros_Selecionados, Objeto_Origem:=B_Apagar_Meta_Por_Func)

        ' Handler runs when the confirmation closes. "Não" does nothing; any other answer removes
        ' the rows through the controller.
        AddHandler _Dlg.Dialogo_Concluido, Sub(Dialogo_Mensagem As Dialogo, Parametros As Dialogo_Concluido_EventArgs)

                                               If Dialogo_Mensagem.Botao_Selecionado = "Não" Then

                                                   Exit Sub
                                               End If

                                               Dim Itens_Apagar = CType(Parametros.Parametros_Adicionais, List(Of View_Meta_Funcionarios))

                                               Try
                                                   Controlador.Remove_MetaFuncionarios(Itens_Apagar)

                                                   ' When no rows remain, focus goes to the add button
                                                   ' after the dialog closes, since the edit and remove
                                                   ' buttons have nothing left to act on.
                                                   If Controlador.Controlador_Meta_Funcionario.Lista.Count = 0 Then

                                                       Dialogo_Mensagem.Retorno_Foco = B_Adicionar_Meta_Por_Func

                                                   End If

                                               Catch excecao As Exception

                                                   Dialogo.Exibir(Tela_Raiz_Meta,
                                                      Tela_Em_Si_Meta, "Erro",
                                                   "Houve o erro abaixo ao apagar a meta de venda por funcionário." & vbCrLf & vbCrLf & excecao.Message,
                                                   Nothing, Nothing, False, , , , B_Novo_Meta)

                                               End Try


                                           End Sub


    End Sub

    ''' <summary>
    ''' Handled is set first and reset for every key other than F1, so only F1 (help) is consumed
    ''' here.
    ''' </summary>
    Private Sub Tela_Meta_Vendas_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        e.Handled = True

        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Tela_Meta_Vendas_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method keeps its value per instance across calls. Loaded
        ' can fire again when the control is re-added to the tree, but initial focus is applied
        ' only the first time.
        Static _focoInicialAplicado As Boolean = False

        If _focoInicialAplicado = True Then Exit Sub

        _focoInicialAplicado = True


        Setar_Foco()

    End Sub

    ''' <summary>
    ''' Tunnelling handler for the screen's shortcuts. It runs before child controls see the key, so
    ''' it first skips any key that comes from inside a dialog, a sub-screen or a search overlay,
    ''' leaving those keys to that overlay.
    ''' </summary>
    Private Sub Tela_Meta_Vendas_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.PreviewKeyDown

        If TypeOf e.OriginalSource IsNot UIElement Then
            Exit Sub
        End If

        Dim Dlg As Dialogo
        Dim Busca_Filiais As Tela_Busca_Basicos(Of Filiais, Filiais)
        Dim Busca_Funcionarios As Tela_Busca_Basicos(Of Funcionarios, Funcionarios)
        Dim Nova_Meta As UC_Meta_Vendas_Nova_Meta
        Dim Editar_Metas As UC_Meta_Vendas_Editar_Metas

        Dlg = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Dialogo)(e.OriginalSource)

        If Dlg IsNot Nothing Then
            Exit Sub
        End If

        Nova_Meta = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of UC_Meta_Vendas_Nova_Meta)(e.OriginalSource)

        If Nova_Meta IsNot Nothing Then
            Exit Sub
        End If

        Busca_Funcionarios = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Busca_Basicos(Of Funcionarios, Funcionarios))(e.OriginalSource)

        If Busca_Funcionarios IsNot Nothing Then
            Exit Sub
        End If

        Busca_Filiais = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Busca_Basicos(Of Filiais, Filiais))(e.OriginalSource)

        If Busca_Filiais IsNot Nothing Then
            Exit Sub
        End If

        Editar_Metas = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of UC_Meta_Vendas_Editar_Metas)(e.OriginalSource)

        If Editar_Metas IsNot Nothing Then
            Exit Sub
        End If

        ' Acts only for keys whose source lies inside a Tela_Meta_Vendas: F2 saves, F5 starts a
        ' new record, Escape closes and F11 goes back. Each key acts only while its button is
        ' enabled, and Escape and unlisted keys are passed on when unused.
        Dim _Tela_Meta = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Meta_Vendas)(e.OriginalSource)

        If _Tela_Meta IsNot Nothing Then
            e.Handled = True

            Select Case e.Key
                Case Key.F2
                    If _Tela_Meta.B_Gravar_Meta.IsEnabled Then
                        _Tela_Meta.B_Gravar_Meta.Focus()
                        _Tela_Meta.B_Gravar_Meta.Gravar()
                    End If

                Case Key.F5
                    If _Tela_Meta.B_Novo_Meta.IsEnabled Then
                        _Tela_Meta.B_Novo_Meta_Click()
                    End If

                Case Key.Escape
                    If _Tela_Meta.Botoes_Controle_Tela.IsEnabled Then
                        _Tela_Meta.Botoes_Controle_Tela.Fechar()
                    Else
                        e.Handled = False
                    End If
                Case Key.F11
                    If _Tela_Meta.B_Voltar_Meta.IsEnabled Then
                        _Tela_Meta.B_Voltar_Meta_Click()
                    End If
                Case Else
                    e.Handled = False
            End Select


        End If


    End Sub

    ''' <summary>
    ''' Automatic lookup of an existing goal for the chosen filial and period. It runs when the
    ''' filial name text changes or when either date loses focus.
    ''' </summary>
    Private Sub LostFocus_Pesquisa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Filial_Nome.TextChanged, Periodo_Fim.LostFocus, Periodo_Inicio.LostFocus

        If Controlador.Situacao_Linha = Situacao_Linha.Buscando_Linha Then Exit Sub

        If _Editando Then Exit Sub

        ' When focus has moved onto a button, the busy spinner or a list item, the user is acting
        ' on that control, so no lookup is started from here.
        If Keyboard.FocusedElement Is Nothing Then Exit Sub

        If New Type() {GetType(System.Windows.Controls.Button),
                       GetType(Espera_Circular),
                       GetType(JaltaRioControls.JaltaRioListBoxItem)}.Contains(Keyboard.FocusedElement.GetType) Then Exit Sub

        ' All three header values must be present before a lookup.
        If Controlador.Detalhe_Filial.Valor_Detalhe <> "" And Not Periodo_Inicio.Data_Selecionada Is Nothing And Not Periodo_Fim.Data_Selecionada Is Nothing Then

            ' Only a filial different from the last one searched triggers a lookup. For example,
            ' with Valor_Filial 0, choosing filial 3 with both dates set searches and stores 3; a
            ' later focus loss with filial 3 still chosen is skipped.
            If Valor_Filial <> Controlador.Detalhe_Filial.Valor_Salvar Then
                'Busca Novamente

                Valor_Filial = Controlador.Detalhe_Filial.Valor_Salvar

                Controlador.Periodo_Inicio = Periodo_Inicio.Data_Selecionada
                Controlador.Periodo_Fim = Periodo_Fim.Data_Selecionada

                ' Paused so the fields refreshed by the lookup are not taken as user edits. A hit
                ' restarts the checker with the loaded record as baseline and locks the header; a
                ' miss just unpauses it, so the values the user typed still count as changes.
                _DChecker.Pausado = True

                If Controlador.Acha1(Controlador.Detalhe_Filial.Valor_Salvar, False, Periodo_Inicio.Data_Selecionada, Periodo_Fim.Data_Selecionada) Then

                    _DChecker.Start()

                    AtivaInativaCabecalho(False)
                    If Ambiente.Filial_Atual.Instancia.Gravar_Log Then
                        Grava_Log("Buscou um registro - " &
                                  "Descrição " & Controlador.Linha.Descricao, Tipo_Log.Consulta)
                    End If
                Else
                    _DChecker.Pausado = False
                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' An empty list cannot be navigated, so focus passes straight to the add button.
    ''' </summary>
    Private Sub Lista_Meta_Por_Funcionario_GotFocus(sender As Object, e As RoutedEventArgs) Handles Lista_Meta_Por_Funcionario.GotFocus

        If Lista_Meta_Por_Funcionario.Items.Count = 0 Then

            B_Adicionar_Meta_Por_Func.Focus()

            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Tab inside the list jumps to the add button instead of stepping through the list's items.
    ''' </summary>
    Private Sub Lista_Meta_Por_Funcionario_KeyDown(sender As Object, e As KeyEventArgs) Handles Lista_Meta_Por_Funcionario.KeyDown
        If e.Key = Key.Tab Then
            B_Adicionar_Meta_Por_Func.Focus()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Double-click opens the selected row for editing, but only when the click actually landed on
    ''' a list item.
    ''' </summary>
    Private Sub Lista_Meta_Por_Funcionario_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Lista_Meta_Por_Funcionario.MouseDoubleClick

        If Lista_Meta_Por_Funcionario.SelectedItem Is Nothing Then Exit Sub

        If Funcoes.Verifica_Se_Clicou_ListBoxItem(e) = False Then Exit Sub

        Dim registro_selecionado As View_Meta_Funcionarios = Lista_Meta_Por_Funcionario.SelectedValue

        Controlador.Controlador_Meta_Funcionario.Acha1(Function(Meta_Funcionario As View_Meta_Funcionarios) Meta_Funcionario.Ordem = registro_selecionado.Ordem)

        Insere_Tela_Meta_Funcionario(True)

    End Sub

#End Region

#Region "Pesquisa"

    ''' <summary>
    ''' Only asks for confirmation; _Dlg_Copiar is declared WithEvents, so the answer is handled in
    ''' _Dlg_Copiar_Dialogo_Concluido.
    ''' </summary>
    Private Sub B_Copiar_Meta_Click(sender As Object, e As RoutedEventArgs) Handles B_Copiar_Meta.Click


        _Dlg_Copiar = New Dialogo(Tela_Raiz_Meta, Tela_Em_Si_Meta, "Copiar meta",
                                                  "Essa opção copiará as metas dos funcionários já lançadas em outro período. Deseja continuar?",
                                                  {"Sim", "Não"},
                                                  {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Sim",
                                                  S9_Funcoes.Tamanhos_Dialogo_Modal.MEDIO, Objeto_Origem:=B_Copiar_Meta)


    End Sub

    ''' <summary>
    ''' On any answer other than "Não", opens a goal search in which the user picks the source
    ''' record to copy from.
    ''' </summary>
    Private Sub _Dlg_Copiar_Dialogo_Concluido(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs) Handles _Dlg_Copiar.Dialogo_Concluido

        If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

        ' The search gets its own Classe_Meta_Vendas instance, separate from this screen's
        ' controller.
        _Pesquisa_Meta = New Tela_Busca_Simples(Of S9DbContext, Meta_Venda, Meta_Venda, Classe_Meta_Vendas, Tela_Meta_Vendas)("Metas de Vendas - Busca",
                                                                                                                            {"Busca_Simples_Meta_Vendas"},
                                                                                                                            "Estilo_Expander_Busca_Movimento",
                                                                                                                            "Estilo_Borda_Externa_Movimento",
                                                                                                                            "Nome",
                                                                                                                            New MetaVendasBuscaFiltro With {.Nao_Altera_Filtro = True},
                                                                                                                            Nothing,
                                                                                                                            Nothing,
                                                                                                                            False,
                                                                                                                            False,
                                                                                                                            Nothing,
                                                                                                                            "",
                                                                                                                            "Últimos Acessados",
                                                                                                                            Nothing,
                                                                                                                            True,
                                                                                                                            Nothing,
                                                                                                                            True,
                                                                                                                            ,
                                                                                                                            New Classe_Meta_Vendas(False))

        AutomationProperties.SetAutomationId(_Pesquisa_Meta, "Sub_Pesquisa_Metas")

        ' The search controller receives the current record's Ordem as the goal it ignores.
        _Pesquisa_Meta.Controlador.Ordem_Meta_Ignorar = _Controlador.Linha.Ordem

        _Pesquisa_Meta.Abrir_Selecao(Tela_Raiz_Meta,
                                     Tela_Em_Si_Meta,
                                     B_Copiar_Meta,
                                     "",
                                     Padding_Raiz:=New Thickness(30, 25, 30, 25))

    End Sub

    Private Sub _Pesquisa_Meta_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Meta_Venda_Detalhe) Handles _Pesquisa_Meta.Terminou_Pesquisa


        If Cancelado Then Exit Sub

        ' A source with the same filial and exactly the same start and end dates as the current
        ' record is refused; any difference in one of the three lets the copy go ahead.
        If Entidade_Selecionada.Periodo_Inicio = Controlador.Linha.Periodo_Inicio And Entidade_Selecionada.Periodo_Fim = Controlador.Linha.Periodo_Fim And Entidade_Selecionada.Ordem_Filial = Controlador.Linha.Ordem_Filial Then

            Dialogo.Exibir(Tela_Raiz_Meta,
                           Tela_Em_Si_Meta,
                           "Atenção",
                           "Não é possível copiar meta da mesma Filial, com mesmo mês e ano.",
                           {"Ok"},
                           Nothing,
                           False,
                           "Ok",
                           S9_Funcoes.Tamanhos_Dialogo_Modal.MEDIO,
                           Nothing,
                           B_Copiar_Meta)

        Else

            Copiar_Registro_Meta(Entidade_Selecionada)

        End If

    End Sub


#End Region

#Region "Metas por funcionários"

    ''' <summary>
    ''' A new editor is built on every click and linked back to this screen. Focus goes to its
    ''' editor only after the show animation ends, when the control is on screen.
    ''' </summary>
    Private Sub B_Editar_Todas_Meta_Por_Func_Click(sender As Object, e As RoutedEventArgs) Handles B_Editar_Todas_Meta_Por_Func.Click

        _UC_Meta_Vendas_Editar_Metas = New UC_Meta_Vendas_Editar_Metas
        _UC_Meta_Vendas_Editar_Metas.Tela_Pai = Me

        Exibir_Tela(_UC_Meta_Vendas_Editar_Metas,
                    Tela_Raiz_Meta,
                    Tela_Em_Si_Meta,
                    Finalizar_Animacao_Callback:=Sub()

                                                     _UC_Meta_Vendas_Editar_Metas.Meta_Editar_Metas.Focus()

                                                 End Sub)

    End Sub

    ''' <summary>
    ''' Start-date errors include the "Data Errada" range error, which an end-date change may
    ''' resolve, so any message on Periodo_Inicio is cleared here.
    ''' </summary>
    Private Sub Periodo_Fim_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Periodo_Fim.Data_Selecionada_Changed
        If Not String.IsNullOrEmpty(Periodo_Inicio.Mensagem_Erro) Then
            Periodo_Inicio.Mensagem_Erro = ""
            Periodo_Inicio.Mensagem_Atencao = ""
        End If
    End Sub

    ''' <summary>
    ''' Deletion needs the Apagar permission and then a confirmation whose default button is "Não".
    ''' </summary>
    Private Sub B_Apagar_Meta_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Meta.Click

        If Not Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Meta_Vendas_Cadastro", Classe_Segurancas.Tipo_Funcao.Apagar, B_Apagar_Meta) Then Exit Sub

        Dim _Dlg = New Dialogo(Tela_Raiz_Meta, Tela_Em_Si_Meta, "Apagar",
                                          "Deseja apagar esse registro?",
                                          {"Sim", "Não"},
                                          {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", S9_Funcoes.Tamanhos_Dialogo_Modal.MEDIO)

        AddHandler _Dlg.Dialogo_Concluido, Sub(d As Dialogo, args As Dialogo_Concluido_EventArgs)

                                               If d.Botao_Selecionado = "Não" Then
                                                   B_Apagar_Meta.Focus()

                                                   Exit Sub
                                               End If

                                               Try

                                                   ' Both log texts are built before Apagar_Linha so
                                                   ' they describe the record being deleted.
                                                   Dim det As String = _Controlador.Linha.Ordem & " - " & _Controlador.Linha.Descricao

                                                   Dim Msg_log As String = "Ordem:" & Controlador.Linha.Ordem & " Ordem Filial:" & Controlador.Linha.Ordem_Filial & " Período:" & Controlador.Linha.Periodo_Inicio & "-" & Controlador.Linha.Periodo_Fim

                                                   _Controlador.Apagar_Linha()

                                                   Grava_Log("Apagou registro: " & det, Tipo_Log.Exclusao)

                                                   Log.Escrever(Modulo.Cadastro, Telas.Tela_Meta_Vendas, Acao_BASICO.Excluir, Msg_log)

                                                   ' The checker is restarted before B_Novo_Meta_Click,
                                                   ' which goes through Novo(True) and its
                                                   ' unsaved-changes confirmation.
                                                   _DChecker.Start()

                                                   B_Novo_Meta_Click()

                                               Catch excecao As Excecoes.Falha_Insercao

                                                   Dialogo.Exibir(Tela_Raiz_Meta,
                                                         Tela_Em_Si_Meta, "Atenção",
                                                         excecao.Message,
                                                         Nothing, Nothing, False, , , , Filial)

                                               Catch excecao As Excecoes.Falha_Exclusao

                                                   Dialogo.Exibir(Tela_Raiz_Meta,
                                                            Tela_Em_Si_Meta,
                                                            "Atenção",
                                                            excecao.Mensagem_Geral, Nothing, Nothing, False, , , , B_Apagar_Meta)

                                               Catch excecao As Exception

                                                   Dialogo.Exibir(Tela_Raiz_Meta,
                                                         Tela_Em_Si_Meta,
                                                         "Atenção",
                                                         excecao.Message, Nothing, Nothing, False, , , , B_Apagar_Meta)

                                               End Try
                                           End Sub

    End Sub

    ''' <summary>
    ''' Creates a fresh employee-goal sub-screen on each call; Editando selects its edit mode, and
    ''' Tela_Pai lets it call back into this screen.
    ''' </summary>
    Private Sub Insere_Tela_Meta_Funcionario(Optional Editando As Boolean = False)

        _UC_Novo_Meta_Funcionario = New UC_Meta_Vendas_Nova_Meta(Editando)
        _UC_Novo_Meta_Funcionario.Tela_Pai = Me

        _DChecker.Forcar_Carregar()

        Exibir_Tela(_UC_Novo_Meta_Funcionario,
                    Tela_Raiz_Meta,
                    Tela_Em_Si_Meta)

    End Sub

    ''' <summary>
    ''' Has no access modifier, so it is Public and can be called from the sub-screen. After the
    ''' hide animation, focus returns to the button that fits the mode, judged by whether the
    ''' sub-screen's header text contains "Editar".
    ''' </summary>
    Sub Remove_Tela_Meta_Funcionario()

        Ocultar_Tela(_UC_Novo_Meta_Funcionario,
                Finalizar_Animacao_Callback:=Sub()

                                                 If _UC_Novo_Meta_Funcionario.Cab_Nome.Text.Contains("Editar") Then
                                                     B_Editar_Meta_Por_Func.Focus()
                                                 Else
                                                     B_Adicionar_Meta_Por_Func.Focus()
                                                 End If

                                                 ' Raises a property-changed notification for
                                                 ' HabilitaBotoesFuncionario_Outros so bindings on
                                                 ' that name re-read it once the sub-screen is gone.
                                                 Controlador.Envia_Propriedade_Alterada("HabilitaBotoesFuncionario_Outros")

                                             End Sub)

    End Sub

    ''' <summary>
    ''' Public like Remove_Tela_Meta_Funcionario; returns focus to the "edit all" button after the
    ''' editor's hide animation.
    ''' </summary>
    Sub Remove_Tela_Editar_Meta()

        Ocultar_Tela(_UC_Meta_Vendas_Editar_Metas,
                Finalizar_Animacao_Callback:=Sub()

                                                 B_Editar_Todas_Meta_Por_Func.Focus()

                                             End Sub)

    End Sub

    ''' <summary>
    ''' The thread-pool task only queues the work back onto the dispatcher, so the copy, its dialog
    ''' and its log all run on the UI thread. The Await completes once the work is queued, not when
    ''' the copy has finished.
    ''' </summary>
    Private Async Sub Copiar_Registro_Meta(Entidade_Selecionada As Meta_Venda)

        Await Task.Factory.StartNew(Sub()

                                        Dispatcher.BeginInvoke(New UiCallback(Sub()

                                                                                  Try

                                                                                      Me.Controlador.Copiar_Metas(Entidade_Selecionada)

                                                                                      Dialogo.Exibir(Tela_Raiz_Meta,
                                                                                                     Tela_Em_Si_Meta,
                                                                                                     "Dados Copiados",
                                                                                                     "Os dados foram copiados.",
                                                                                                     Nothing, Nothing, False, , , , B_Novo_Meta)

                                                                                      ' The log is written only after Copiar_Metas returns
                                                                                      ' without an exception, and names both the source
                                                                                      ' and the destination goal.
                                                                                      Dim Msg_log As String = "Copiou meta de venda " & Entidade_Selecionada.Descricao & " para a meta de venda " & Controlador.Linha.Descricao

                                                                                      Log.Escrever(Modulo.Cadastro, Telas.Tela_Copiadora_Metas, Acao_INTERMEDIARIO.Alterar, Msg_log)

                                                                                  Catch excecao As Exception
                                                                                      Dialogo.Exibir(Tela_Raiz_Meta,
                                                                                                     Tela_Em_Si_Meta, "Atenção",
                                                                                                     excecao.Message,
                                                                                                     Nothing, Nothing, False, , , , B_Copiar_Meta)

                                                                                  End Try

                                                                              End Sub))

                                    End Sub)
    End Sub

    ''' <summary>
    ''' True unlocks filial and both period fields for a new record; False locks them once a record
    ''' is saved or loaded.
    ''' </summary>
    Private Sub AtivaInativaCabecalho(AtivoInativo As Boolean)

        Filial.IsEnabled = AtivoInativo
        Periodo_Inicio.IsEnabled = AtivoInativo
        Periodo_Fim.IsEnabled = AtivoInativo


    End Sub

    ''' <summary>
    ''' Moving to another entry in the side list is blocked while the list is disabled, while
    ''' _Editando is set, or when the user keeps unsaved changes.
    ''' </summary>
    Private Sub Busca_Lateral_Preparando_Para_Mover(sender As Object, ByRef e As Preparando_Para_MoverEventArgs) Handles Busca_Lateral.Preparando_Para_Mover
        If Busca_Lateral.IsEnabled = False Then
            e.Cancelar_Mover = True
            Exit Sub
        End If

        If _Editando Then
            e.Cancelar_Mover = True
            Exit Sub
        End If

        e.Cancelar_Mover = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Meta)

        ' When the move goes ahead, the checker is paused for the coming load; Editar's
        ' continuation restarts it on success and unpauses it on failure.
        If e.Cancelar_Mover = False Then
            _DChecker.Pausado = True
        End If
    End Sub

    ''' <summary>
    ''' Loads the side-list entry the user selected. Index -1 (nothing selected) and reselecting the
    ''' record already shown are ignored.
    ''' </summary>
    Private Sub Busca_Lateral_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Busca_Lateral.SelectionChanged
        If Busca_Lateral.SelectedIndex = -1 Then Exit Sub

        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Meta) Then Exit Sub

        If Controlador.Linha.Ordem = CType(Busca_Lateral.SelectedItem, Meta_Venda_Detalhe).Ordem Then Exit Sub

        ' Asks Editar to find the record by Ordem (Usar_Ordem True) with Procura_Codigo 0. Because
        ' Editar returns before loading finishes, the Setar_Foco below runs first, and Editar's
        ' continuation sets focus again after the load.
        Editar(CType(Busca_Lateral.SelectedItem, Meta_Venda_Detalhe).Ordem, False, 0, True)

        Setar_Foco(CType(Busca_Lateral.SelectedItem, Meta_Venda_Detalhe).Ordem)
    End Sub

    ''' <summary>
    ''' Writes a normal-level log in the Cadastros module that records the current line's Ordem and
    ''' Descricao and the current filial.
    ''' </summary>
    Public Sub Grava_Log(Descricao As String, Tipo As Funcoes_Util_Dados.Tipo_Log)

        Funcoes_Util_Dados.Gravar_Log(Modulo_Log:=Funcoes_Util_Dados.Modulo_Log.Cadastros, Origem_Acao:=Tela_Enum, Tipo_Log:=Tipo,
                                      Nivel:=Funcoes_Util_Dados.Nivel_Log.Normal, Descricao_Log:=Descricao, Ordem_Origem_Log:=Controlador.Linha.Ordem,
                                      Ordem_Filial:=Ambiente.Filial_Atual.Instancia.Ordem, Nome_Origem_Log:=Controlador.Linha.Descricao)

    End Sub

#End Region

#End Region

End Class
