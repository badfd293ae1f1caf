' Code-behind for the WPF screen that edits one agenda record and its contacts, hosted by a
' generic search screen that supplies the shared controller. Configura must run first: it takes
' the controller, binds the contacts list and creates the dirty checker that the new, navigate,
' back and close paths consult before discarding edits. Novo and Editar load a blank or found
' record into the controller's current line and reset or load that record's security lists. The
' save handler checks permissions, writes the line and its contact list, logs the change and
' restarts change tracking. Contacts, CEP lookup, city search, permissions, birthdays and the
' printed sheet open as animated overlays that hand focus back to this screen when they close.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Funcoes
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Ambiente.Ambiente
Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports System.Data.Entity
Imports JaltaRioControls
Imports JaltaRio_Funcoes.Arvore_Visual

''' <summary>
''' Implements the local edit-screen contract (Configura, Novo, Editar, Setar_Foco) through which
''' the parent search screen drives this screen.
''' </summary>
Public Class Tela_Agenda
    Implements ITela_Edicao_Local

#Region "Enumerador"

    ''' <summary>
    ''' Identifies this screen as the agenda origin, both for the F1 help lookup and for every entry
    ''' written through Grava_Log.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs
        Get
            Return Enumerador.Tela_Origem_Logs.Agenda
        End Get
    End Property
#End Region

#Region "Propriedades "
    ''' <summary>
    ''' Tracks unsaved edits inside Grid_Conteudo. It is created in Configura, so it is Nothing
    ''' until Configura has run. Its DirtyChanged event decides whether B_Gravar is enabled.
    ''' </summary>
    Public WithEvents DChecker As S9_DirtyChecker.DirtyChecker
    ''' <summary>
    ''' Parent search screen, set by Configura or the Tela_Pai property. It supplies the controller,
    ''' the search list and the calls that show or remove this screen.
    ''' </summary>
    Private _Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Agenda, Agenda_Detalhes, Classe_Agenda, Tela_Agenda)
    ''' <summary>
    ''' Contact editor overlay currently open. A new one is created on each add or edit, and
    ''' Remove_Novo_Contato fades it out.
    ''' </summary>
    Private Agenda_Contato As UC_Agenda_Novo_Contato
    ''' <summary>
    ''' Group-creation overlay whose text Remove_Novo_Grupo reads before hiding it.
    ''' </summary>
    Private _UC_Novo_Grupo As UC_Agenda_Novo_Grupo
    ''' <summary>
    ''' True while the permissions panel is shown; Mostra_Seguranca reads it to pick the show or
    ''' hide storyboard and then flips it.
    ''' </summary>
    Private _Menu_Aberto As Boolean = False
    ''' <summary>
    ''' Set once the duplicate-name warning has been shown, so Nome_LostFocus does not repeat it.
    ''' Any edit of the name clears it again.
    ''' </summary>
    Private _Msg_Nome_Repitido As Boolean = False
    ''' <summary>
    ''' Novo fills these three fields with the area key, city and state from pinned labels and
    ''' writes them into the new blank line.
    ''' </summary>
    Private _Aux_Area As Integer
    Private _Aux_Cidade As String
    Private _Aux_Estado As String
    ''' <summary>
    ''' CEP lookup overlay, declared WithEvents so its search-completed and closed events reach the
    ''' handlers in the CEP region.
    ''' </summary>
    Private WithEvents _UC_Cep As UC_CEP
    Private WithEvents _Dlg_Apagar As Dialogo
    ''' <summary>
    ''' Controller for the current agenda line, its area detail and its contact list; Configura
    ''' copies it from the parent's controller.
    ''' </summary>
    Private _Controlador_Agenda As Classe_Agenda
    ''' <summary>
    ''' Report search used by the print button; its Pesquisa_Concluida event opens the report once
    ''' the data is ready.
    ''' </summary>
    Public WithEvents _Pesquisa_Agenda As New Classe_Tela_Agenda_Relatorio
    Private _Impressao_Tela As Boolean
    ''' <summary>
    ''' Waiting spinner overlay that is shown while the printed sheet is prepared.
    ''' </summary>
    Private Tela_Espera As New Espera_Circular
    Private _Espera_Circular_Editar As Espera_Circular
#End Region


#Region "Propriedades Get Set"

    ''' <summary>
    ''' Builds the permissions control on first access and makes it the only child of
    ''' Grid_Permissoes. The Static local keeps that one instance for all later reads on this
    ''' screen, so every caller works with the same security controller.
    ''' </summary>
    Public ReadOnly Property UC_Permissoes As UC_Permissoes(Of View_Agenda_Grupos, View_Agenda_Funcionarios)
        Get
            Static _permissoes As UC_Permissoes(Of View_Agenda_Grupos, View_Agenda_Funcionarios) = Nothing

            If _permissoes Is Nothing Then
                _permissoes = New UC_Permissoes(Of View_Agenda_Grupos, View_Agenda_Funcionarios)(Nothing, Tela_Raiz, Tela_Em_Si)
                ' The grid is cleared before the add so the permissions control is its only child.
                Grid_Permissoes.Children.Clear()
                Grid_Permissoes.Children.Add(_permissoes)
            End If

            Return _permissoes
        End Get
    End Property

    Public Property Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Agenda, Agenda_Detalhes, Classe_Agenda, Tela_Agenda)
        Get
            Return _Tela_Pai
        End Get
        Set(ByVal value As Tela_Busca_Simples(Of S9DbContext, Agenda, Agenda_Detalhes, Classe_Agenda, Tela_Agenda))
            _Tela_Pai = value
        End Set
    End Property

    Public ReadOnly Property Controlador_Agenda As Classe_Agenda
        Get
            Return _Controlador_Agenda
        End Get
    End Property

#End Region

#Region "Configuracao"

    ''' <summary>
    ''' Must be called before the screen is used. It takes the controller from the parent, rebuilds
    ''' the group list and binds the contacts list to the contact controller. It also creates the
    ''' dirty checker over Grid_Conteudo, which is started later in Loaded, Novo or after saving.
    ''' </summary>
    Public Sub Configura(ByVal Tela_Pai As Tela_Busca_Simples) Implements ITela_Edicao_Local.Configura

        ' Funcao chamada na criacao da Tela
        '
        _Tela_Pai = Tela_Pai

        _Controlador_Agenda = _Tela_Pai.Controlador
        _Controlador_Agenda.Remonta_Lista_Grupos()

        Grid_Contatos.IsEnabled = True

        ' Faz bind do controle dos contatos
        '
        Lista_Contatos.DataContext = _Controlador_Agenda.Controlador_Contatos

        ' Each call creates a fresh checker. Through WithEvents this replaces any earlier one
        ' together with its DirtyChanged wiring.
        DChecker = New S9_DirtyChecker.DirtyChecker
        DChecker.Container = Grid_Conteudo

    End Sub

#End Region

    ''' <summary>
    ''' The body runs only on the first Loaded event of this instance. WPF can raise Loaded again
    ''' when the element is re-attached, and the Static flag stops focus and the dirty baseline from
    ''' being reset each time.
    ''' </summary>
    Private Sub Tela_Agenda_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Static _jaCarregou As Boolean = False

        If _jaCarregou Then
            Exit Sub
        Else
            _jaCarregou = True
        End If

        Area_Busca.Focus()

        ' Starts dirty tracking from the values currently shown, so later edits are compared
        ' against them.
        DChecker.Start()

    End Sub


#Region "Segurança"

    Private Sub Botao_Seguranca_Click(sender As Object, e As RoutedEventArgs) Handles Botao_Seguranca.Click
        Call Mostra_Seguranca()
    End Sub
    ''' <summary>
    ''' Toggles the permissions panel with storyboard resources. With Somente_Esconder set it only
    ''' hides: if the panel is closed and Somente_Esconder is True, it returns at once; if the panel
    ''' is closed and the flag is False, it plays Mostra_Permissoes.
    ''' </summary>
    Private Sub Mostra_Seguranca(Optional ByVal Somente_Esconder As Boolean = False)

        If (Not _Menu_Aberto) And (Somente_Esconder = True) Then Exit Sub

        Dim Animacao_Escolhida As New System.Windows.Media.Animation.Storyboard

        If Not _Menu_Aberto Then
            Animacao_Escolhida = Me.FindResource("Mostra_Permissoes")
            _Menu_Aberto = True
            Dim Ao_Mostrar As EventHandler = Nothing
            ' The handler removes itself on completion, so it runs once per toggle even if the
            ' same storyboard object is returned by FindResource again.
            Ao_Mostrar = Sub(s As Object, a As EventArgs)
                             RemoveHandler Animacao_Escolhida.Completed, Ao_Mostrar
                             UC_Permissoes.B_Adicionar_Usuario.Focus()
                         End Sub
            AddHandler Animacao_Escolhida.Completed, Ao_Mostrar
            ' The button's Tag holds the inverse of the panel state: False while open, True while
            ' closed.
            Botao_Seguranca.Tag = False
        Else
            Animacao_Escolhida = Me.FindResource("Esconde_Permissoes")
            _Menu_Aberto = False
            Dim Ao_Esconder As EventHandler = Nothing
            Ao_Esconder = Sub(s As Object, a As EventArgs)
                              RemoveHandler Animacao_Escolhida.Completed, Ao_Esconder
                              Area_Busca.Focus()
                          End Sub
            AddHandler Animacao_Escolhida.Completed, Ao_Esconder
            Botao_Seguranca.Tag = True
        End If
        ' Begins the storyboard chosen above; the handler attached to it moves focus once it
        ' completes.
        Animacao_Escolhida.Begin()

    End Sub

#End Region ' Segurança


    ''' <summary>
    ''' Prepares a blank record. Returns False when there is no parent, or when Verificar_DChecker
    ''' is set and the user keeps the unsaved edits. Otherwise it clears errors and the side search,
    ''' builds a new line, limits security to the current user and restores any pinned area, city or
    ''' state. Ignorar_Foco is not read.
    ''' </summary>
    Public Function Novo(Optional ByVal Verificar_DChecker As Boolean = False,
                        Optional ByVal Novo_Codigo As Object = 0,
                        Optional ByVal Ignorar_Foco As Boolean = False) As Boolean _
                        Implements ITela_Edicao_Local.Novo

        ' função chamada quando o botão novo é clicado
        ' 
        If _Tela_Pai Is Nothing Then
            Novo = False
            Exit Function
        End If

        ' When the screen is not in the visual tree yet, the parent is asked to show it first.
        If Me.Parent Is Nothing Then
            _Tela_Pai.Exibe_Tela_Edicao()
        End If

        If Verificar_DChecker Then
            If Not DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then

                Novo = False
                Exit Function
            End If

        End If

        Funcoes.Limpa_Mensagens_Erro(Me)

        B_Gravar.Ocultar_Gravado()
        Busca_Lateral.Limpar()

        ' The carry-over values are reset first, so unpinned fields start empty. _Aux_Area takes
        ' Nothing, which is zero for an Integer.
        _Aux_Cidade = ""
        _Aux_Estado = ""
        _Aux_Area = Nothing

        ' Only pinned labels keep their value. For example, with city pinned and state not, the
        ' new line gets the old city and an empty UF.
        If Label_Cidade.Pinado Then
            _Aux_Cidade = Cidade.Text
        End If

        If Label_Estado.Pinado Then
            _Aux_Estado = Me.UF.Text
        End If

        If Label_Areas.Pinado Then
            _Aux_Area = _Controlador_Agenda.Detalhe_Areas.Valor_Chave
        End If


        ' Pausamos o DChecker, para evitar o erro de pergunta de log sair sem *Area referente à ação do uc_cep_lostfocus que força o preenchimento do campo cep no controlador_Agenda
        DChecker.Pausado = True
        ' Nova_Linha replaces the controller's current line, which is why the pinned values were
        ' read from the controls before this call.
        _Tela_Pai.Controlador.Nova_Linha()

        ' The unsaved record gets parent order 0 and empty security lists. The current user is
        ' then added by Ordem as the only employee entry.
        UC_Permissoes.Controlador_Escritorio_Seguranca.Ordem_Pai = 0
        UC_Permissoes.Controlador_Escritorio_Seguranca.Limpa_Listas_Seguranca()
        UC_Permissoes.Controlador_Escritorio_Seguranca.Adiciona_Funcionario(Usuario_Atual.Instancia.Ordem, True)

        ' These assignments come after Nova_Linha so they land on the new line rather than the one
        ' just discarded.
        _Controlador_Agenda.Linha.UF = _Aux_Estado
        _Controlador_Agenda.Linha.Cidade = _Aux_Cidade
        _Controlador_Agenda.Detalhe_Areas.Valor_Chave = _Aux_Area

        Funcoes.Limpa_Mensagens_Erro(Me.Grid_Principal)

        Area_Busca.Focus()
        ' Tracking resumes only after all the programmatic assignments above.
        DChecker.Pausado = False

        ' With the default Novo_Codigo of 0 the blank record becomes the clean baseline; any other
        ' value leaves the baseline unchanged.
        If Novo_Codigo = 0 Then
            DChecker.Start()
        End If

        Novo = True

    End Function

    ''' <summary>
    ''' Loads a record through the parent's controller. Acha1 searches by Valor_Localizar, using the
    ''' order key when Usar_Ordem is set. On a miss, and only when Procura_Codigo is 0, a blank line
    ''' is created and a not-found dialog is shown. On a hit, the security context is rebuilt for
    ''' the record. Volta_Primeira_Aba is not read.
    ''' </summary>
    Public Async Sub Editar(Valor_Localizar As Object,
                            Optional ByVal Volta_Primeira_Aba As Boolean = True,
                            Optional ByVal Procura_Codigo As Object = 0,
                            Optional ByVal Usar_Ordem As Boolean = False) _
                            Implements ITela_Edicao_Local.Editar

        If Not _Tela_Pai.Controlador.Acha1(Valor_Localizar, True, Usar_Ordem) Then

            ' Queued through BeginInvoke, so the reset and the dialog run on a later dispatcher
            ' turn instead of inside the current call.
            Me.Dispatcher.BeginInvoke(Sub()

                                          If Procura_Codigo = 0 Then

                                              _Tela_Pai.Controlador.Nova_Linha()

                                              Dialogo_Modal.Mostrar("Atenção", "O registro não foi encontrado.",
                                                                    Me.B_Novo, Nothing, Nothing, False, "OK",
                                                                    Tamanhos_Dialogo_Modal.Pequeno)

                                              Area_Busca.Focus()

                                          End If

                                      End Sub)

        Else

            UC_Permissoes.Controlador_Escritorio_Seguranca.Inicializa_Contexto_Seguranca()

            ' Ordem_Pai is pointed at the found record before the two lookups, so the employee and
            ' group lists are filled for that record.
            UC_Permissoes.Controlador_Escritorio_Seguranca.Ordem_Pai = Controlador_Agenda.Linha.Ordem
            Controlador_Agenda.Acha_Seguranca_Funcionario(UC_Permissoes.Controlador_Escritorio_Seguranca)
            Controlador_Agenda.Acha_Seguranca_Grupo(UC_Permissoes.Controlador_Escritorio_Seguranca)

        End If

    End Sub

#Region "Evento dos Controles "

    ''' <summary>
    ''' Selects the list item that contains the focused contact text box, so clicking or tabbing
    ''' into a row's field also selects that row. If the box is not inside a list item, nothing is
    ''' selected.
    ''' </summary>
    Private Sub TextBox_Contato_GotFocus(sender As Object, e As RoutedEventArgs)


        Dim Item As JaltaRioControls.JaltaRioListBoxItem
        Dim i As Integer = 0

        ' Walks up the visual tree from the text box. The second argument gives the item type to
        ' look for, and it is still Nothing at this point.
        Item = Localiza_Visual_Parent(CType(e.OriginalSource, TextBox), Item)

        If Item Is Nothing Then Exit Sub

        Item.IsSelected = True

    End Sub


    ''' <summary>
    ''' Closing is cancelled when there are unsaved edits and the user chooses to stay.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar

        e.Cancelar = Not DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?")

    End Sub

    ''' <summary>
    ''' Opens the area picker on the controller's area detail, styled for the office module and
    ''' inset by a 200, 70, 200, 70 margin.
    ''' </summary>
    Private Sub Area_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Area_Busca.Clicou_Lupa
        Controlador_Agenda.Detalhe_Areas.Selecionar(Tela_Raiz, Tela_Em_Si, "Áreas - Busca", Nome, , , , , , , , , New Thickness(200, 70, 200, 70), Area_Busca, , , Estilo_Borda_Fundo_Modulos.Escritorio)
    End Sub

    ''' <summary>
    ''' Leaves the edit screen for the search list. It stops if the user keeps the unsaved edits.
    ''' Otherwise it hides the permissions panel, clears the current line and reloads contacts for
    ''' the row still selected in the parent's list, then asks the parent to remove this screen. F11
    ''' also reaches this method.
    ''' </summary>
    Public Sub B_Voltar_Click() Handles B_Voltar.Click


        ' Verifica as configurações do DChecker
        '
        If Not DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then
            Exit Sub
        End If

        Call Mostra_Seguranca(True)

        Controlador_Agenda.Nova_Linha()

        ' The contacts are reloaded by the selected row's Ordem after Nova_Linha has cleared the
        ' line; with no selected row, the contact list is left as it is.
        If _Tela_Pai.ListBox_Busca.SelectedItem IsNot Nothing Then

            Dim Detalhes As Agenda_Detalhes = _Tela_Pai.ListBox_Busca.SelectedItem
            Controlador_Agenda.Controlador_Contatos.Pesquisar(Detalhes.Ordem)

        End If

        _Tela_Pai.Remove_Tela()


    End Sub

    ''' <summary>
    ''' Hides permissions and then starts a new record with the unsaved-changes check. It is also
    ''' called after a successful delete.
    ''' </summary>
    Public Sub B_Novo_Click() Handles B_Novo.Click
        Call Mostra_Seguranca(True)
        Call Novo(True)
    End Sub

    ''' <summary>
    ''' Save handler raised by B_Gravar. It checks the include or alter permission and saves the
    ''' line, then its contact list, then writes a log entry. For edits with detailed logging on, it
    ''' also writes a field-by-field diff. Any failure sets e.Ocorreu_Erro and shows a dialog. On
    ''' success the method returns before the dialog.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        Dim Msg As String
        Dim Controle As Control
        Dim Novo_Registro As Boolean

        ' Default focus target for the error dialog when no specific field is matched.
        Controle = Me.B_Novo

        Try

            ' Taken before saving: an Ordem of 0 marks a record not yet stored. This flag then
            ' decides the permission type, the log wording and whether the diff runs, whatever
            ' Ordem holds after the save.
            Novo_Registro = Controlador_Agenda.Linha.Ordem = 0

            If Not S9_Funcoes.Seguranca.Classe_Segurancas.Consultar_Seguranca(Usuario_Atual.Instancia.Ordem, "Agenda", If(Novo_Registro, S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Incluir, S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Alterar), B_Gravar) Then

                ' A denied permission ends here with the error flag set and no dialog from this
                ' handler.
                e.Ocorreu_Erro = True
                Exit Sub
            End If

            Dim Detalhado As New Funcoes_Util_Dados.Log_Detalhado

            ' Só registra valores antigos se estiver com a configuração ativada nos parâmetros da filial. 
            If Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado Then
                ' Captures the line's values from the change tracker before Gravar_Linha, so
                ' Gravar_Log_Detalhado later has the prior values to compare against.
                Detalhado.Registrar_Valores_Antigos(Controlador_Agenda.Linha, Controlador_Agenda.Contexto_Linha.ChangeTracker)
            End If

            _Tela_Pai.Controlador.Gravar_Linha()


            ' Raises a property-changed notification so bindings on the creator's nickname refresh
            ' after the save.
            _Tela_Pai.Controlador.Envia_Propriedade_Alterada("Apelido_Funcionario_Criou")

            If _Tela_Pai.Controlador.Controlador_Contatos IsNot Nothing Then

                ' Every contact entity the context marks Added is switched to Unchanged before
                ' Gravar_Lista, so saving that context will not insert them. Entries in any other
                ' state keep their state and are saved as usual.
                For Each ItemDB In _Tela_Pai.Controlador.Controlador_Contatos.Contexto_Lista.ChangeTracker.Entries()
                    If ItemDB.State = System.Data.Entity.EntityState.Added Then
                        ItemDB.State = EntityState.Unchanged
                    End If
                Next
                _Tela_Pai.Controlador.Controlador_Contatos.Gravar_Lista()

            End If


            If Novo_Registro Then

                ' grava log para novo registro
                '
                Grava_Log("Gravou um novo registro - Nome: " & Controlador_Agenda.Linha.Nome, Funcoes_Util_Dados.Tipo_Log.Novo)

            Else
                ' grava log para alterar registro
                '
                Grava_Log("Alterou um registro - Nome: " & Controlador_Agenda.Linha.Nome, Funcoes_Util_Dados.Tipo_Log.Alterar)

                If Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado Then

                    ' Pairs each entity property to compare with the label shown in the detailed
                    ' log. Only these twelve fields are reported, from the area order through the
                    ' observations.
                    Dim Lista_Comparar As New List(Of Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log)

                    With Lista_Comparar
                        .Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {
                            .Nome_Campo_Comparar = "Ordem_Area",
                            .Nome_Campo_Apresentar = "Área da Agenda"})


                        .Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {
                             .Nome_Campo_Comparar = "Nome",
                             .Nome_Campo_Apresentar = "Nome"})


                        .Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {
                             .Nome_Campo_Comparar = "Telefone_Principal",
                             .Nome_Campo_Apresentar = "Telefone"})

                        .Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {
                             .Nome_Campo_Comparar = "Endereco",
                             .Nome_Campo_Apresentar = "Endereço"})

                        .Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {
                             .Nome_Campo_Comparar = "Bairro",
                             .Nome_Campo_Apresentar = "Bairro"})

                        .Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {
                             .Nome_Campo_Comparar = "Cidade",
                             .Nome_Campo_Apresentar = "Cidade"})


                        .Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {
                             .Nome_Campo_Comparar = "UF",
                             .Nome_Campo_Apresentar = "Estado"})

                        .Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {
                             .Nome_Campo_Comparar = "Cep",
                             .Nome_Campo_Apresentar = "CEP"})

                        .Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {
                             .Nome_Campo_Comparar = "Nascimento",
                             .Nome_Campo_Apresentar = "Data de Nascimento"})

                        .Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {
                             .Nome_Campo_Comparar = "Email",
                             .Nome_Campo_Apresentar = "E-mail"})

                        .Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {
                             .Nome_Campo_Comparar = "Internet",
                             .Nome_Campo_Apresentar = "Home Page"})

                        .Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {
                             .Nome_Campo_Comparar = "Observacoes",
                             .Nome_Campo_Apresentar = "Observações"})

                    End With

                    ' Writes, for the listed fields, the differences between the earlier snapshot
                    ' and the saved line, under the office module and tagged with the record name.
                    Detalhado.Gravar_Log_Detalhado(Funcoes_Util_Dados.Modulo_Log.Escritorio,
                                       Enumerador.Tela_Origem_Logs.Agenda, Lista_Comparar,
                                       " Registro " & Controlador_Agenda.Linha.Nome)
                End If

            End If

            ' Resets the dirty baseline to the values just saved.
            DChecker.Start()
            Grid_Contatos.IsEnabled = True

            ' Atualize permissoes
            If UC_Permissoes.Controlador_Escritorio_Seguranca.Lista_Seguranca_Funcionarios.Count > 0 Or
                          UC_Permissoes.Controlador_Escritorio_Seguranca.Lista_Seguranca_Grupos.Count > 0 Then

                UC_Permissoes.Controlador_Escritorio_Seguranca.Ordem_Pai = Controlador_Agenda.Linha.Ordem
                UC_Permissoes.Controlador_Escritorio_Seguranca.Atualiza_Grupos()
                UC_Permissoes.Controlador_Escritorio_Seguranca.Atualizar_Funcionarios()


            End If

            ' Skips the error dialog below when the save succeeds.
            Exit Sub

        Catch Ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco

            e.Ocorreu_Erro = True

            Msg = Ex.Message
            ' Maps the missing field's name to the control that shows the message and gets focus
            ' back. Names other than Área, Nome and Telefone leave focus on B_Novo.
            Select Case Ex.Nome_Campo

                Case "Área"
                    Controle = Area_Busca
                    Area_Busca.Mensagem_Erro = Msg

                Case "Nome"
                    Controle = Nome
                    Nome.Mensagem_Erro = Msg

                Case "Telefone"
                    Controle = TelPrinc
                    TelPrinc.Mensagem_Erro = Msg

            End Select

        Catch Ex As Exception

            ' Any other failure shows only its message, and focus returns to B_Novo.
            e.Ocorreu_Erro = True

            Msg = Ex.Message

        End Try

        ' Reached only from the catch blocks. Controle is the control that gets focus after the
        ' dialog closes.
        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Msg, , , False, "OK",
                       Tamanhos_Dialogo_Modal.Pequeno, , Controle)

    End Sub

    ''' <summary>
    ''' Saving is enabled exactly while the checker reports unsaved edits.
    ''' </summary>
    Private Sub _DChecker_DirtyChanged(sender As Object, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles DChecker.DirtyChanged
        Me.B_Gravar.IsEnabled = e.Dirty
    End Sub

    ''' <summary>
    ''' Runs before the side search moves to another record. The move is blocked while the list is
    ''' disabled. Otherwise the user is asked about unsaved edits, and when the move goes ahead,
    ''' tracking is paused while the next record loads.
    ''' </summary>
    Private Sub Busca_Lateral_Preparando_Para_Mover(sender As Object, ByRef e As Preparando_Para_MoverEventArgs) Handles Busca_Lateral.Preparando_Para_Mover
        If Busca_Lateral.IsEnabled = False Then
            e.Cancelar_Mover = True
            Exit Sub
        End If

        e.Cancelar_Mover = Not DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?")

        If Not e.Cancelar_Mover Then
            DChecker.Pausado = True
        End If


    End Sub

    ''' <summary>
    ''' Loads the record picked in the side search unless the user keeps unsaved edits or the pick
    ''' is already the current line. SelectedIndex -1, as left by Busca_Lateral.Limpar in Novo, is
    ''' ignored.
    ''' </summary>
    Private Sub Busca_Lateral_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Busca_Lateral.SelectionChanged

        If Busca_Lateral.SelectedIndex <> -1 Then

            If Not DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then
                Exit Sub
            End If

            ' Comparing by Ordem avoids reloading, and resetting security, for the record already
            ' shown.
            If _Controlador_Agenda.Linha.Ordem = CType(Busca_Lateral.SelectedItem, Agenda_Detalhes).Ordem Then
                Exit Sub
            End If

            Editar(CType(Busca_Lateral.SelectedItem, Agenda_Detalhes).Ordem, Volta_Primeira_Aba:=False, Procura_Codigo:=0, Usar_Ordem:=True)

        End If


    End Sub

    ' nova rotina para corrigir bug de duas teclas serem pressionadas ao
    ' mesmo tempo
    Private Sub Tela_Agenda_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' The key is marked handled up front and unmarked in Case Else, so only the listed
        ' shortcuts are consumed and other keys keep routing to the focused control.
        e.Handled = True

        Select Case e.Key

            Case Key.F1
                ' F1 opens the help entry keyed by this screen's Tela_Enum.
                Call Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

            Case Key.F2
                ' testa tecla F2 (Gravar)

                If B_Gravar.IsEnabled Then
                    ' Focus moves to the button first, so the field being edited loses focus and
                    ' pushes its bound value before Gravar runs.
                    B_Gravar.Focus()
                    B_Gravar.Gravar()
                End If

            Case Key.F5
                ' testa tecla F5 (Novo)
                '
                If B_Novo.IsEnabled Then
                    ' Same as the B_Novo button, with the unsaved-changes check, but the
                    ' permissions panel is not hidden first.
                    Novo(True)
                End If

            Case Key.Escape
                ' testa tecla ESC (fechar)
                '
                Botoes_Controle_Tela.Fechar()

            Case Key.F11
                ' testa tecla F11 (Voltar)
                '
                If B_Voltar.IsEnabled Then
                    ' F11 takes the same path as the back button, but only while that button is
                    ' enabled.
                    Call B_Voltar_Click()
                End If

            Case Else
                e.Handled = False

        End Select

    End Sub

    ''' <summary>
    ''' Opens the basic area registration overlay over the controller's area detail, using the
    ''' inactive-aware basic registration control.
    ''' </summary>
    Private Sub B_Adicionar_Area_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Area.Click

        Controlador_Agenda.Detalhe_Areas.Cadastro_Basico(Tela_Raiz, Tela_Em_Si, New UC_Cadastro_Basico_Inativo, "Agenda - Áreas", Nome)

    End Sub

    ''' <summary>
    ''' Starts a new contact tied to the current agenda order and opens the contact editor. For an
    ''' agenda line not yet saved, that order is 0. The editor's own dirty checker starts, and its
    ''' name field takes focus only in the fade-in callback, once the overlay is visible.
    ''' </summary>
    Private Sub B_Adicionar_Contato_Click() Handles B_Adicionar_Contato.Click

        ' Prepara o controle do contato para um novo registro
        '
        _Controlador_Agenda.Controlador_Contatos.Nova_Linha(_Controlador_Agenda.Linha.Ordem)
        DChecker.Forcar_Carregar(True)

        ' Cria o formulário de edicao do contato
        '
        Agenda_Contato = New UC_Agenda_Novo_Contato(Me)

        ' carrega edição do contato
        '
        Modulo_Animacoes.Exibir_Tela(Agenda_Contato, Tela_Raiz, Tela_Em_Si, , , , , New Animacoes.Opacidade_CallBack(Sub()

                                                                                                                        Agenda_Contato.DChecker.Start()
                                                                                                                        Agenda_Contato.Nome_Agenda_Contato.Focus()

                                                                                                                    End Sub))

    End Sub

    ''' <summary>
    ''' Fades out the contact editor opened by the add or edit paths. Focus goes back to Nome only
    ''' after the fade-out completes.
    ''' </summary>
    Public Sub Remove_Novo_Contato()

        Modulo_Animacoes.Ocultar_Tela(Agenda_Contato, , , , New Animacoes.Opacidade_CallBack(Sub()

                                                                                                 Nome.Focus()

                                                                                                 ' Atualizamos a view agenda, para que seja exibida na busca lateral
                                                                                                 _Controlador_Agenda.Envia_Propriedade_Alterada("Habilita_Botao_Telefones_Outros")

                                                                                             End Sub))

    End Sub

    Private Sub B_Editar_Contato_Click(sender As Object, e As RoutedEventArgs) Handles B_Editar_Contato.Click

        Edita_Contato()

    End Sub

    ''' <summary>
    ''' Shows a notice when no contact is selected. Otherwise it loads the selected contact into the
    ''' contact controller by its Ordem and opens the same editor overlay that the add path uses.
    ''' </summary>
    Private Sub Edita_Contato()

        Dim Contato As Agenda_Contatos

        ' coloca contato para ser editado
        '
        If Lista_Contatos.SelectedItem Is Nothing Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Editar", "Selecione ao menos um contato para editar.", , , , ,
                           Tamanhos_Dialogo_Modal.Pequeno, , Me.B_Editar_Contato)
        Else
            Contato = Lista_Contatos.SelectedValue

            ' Força carregamento dos outros contatos na listbox
            '
            DChecker.Forcar_Carregar(True)

            ' Edita o item
            '
            _Controlador_Agenda.Controlador_Contatos.Acha1(Contato.Ordem)

            ' carrega edição do contato
            '
            Agenda_Contato = New UC_Agenda_Novo_Contato(Me)

            Modulo_Animacoes.Exibir_Tela(Agenda_Contato, Tela_Raiz, Tela_Em_Si, , , , , New Animacoes.Opacidade_CallBack(Sub()

                                                                                                                               Agenda_Contato.DChecker.Start()
                                                                                                                               Agenda_Contato.Nome_Agenda_Contato.Focus()

                                                                                                                           End Sub))

        End If

    End Sub

    ''' <summary>
    ''' Double-clicks outside a list item, such as on empty space below the rows, are ignored.
    ''' </summary>
    Private Sub Lista_Contatos_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Lista_Contatos.MouseDoubleClick
        If Not Funcoes.Verifica_Se_Clicou_ListBoxItem(e) Then Exit Sub
        Call Edita_Contato()
    End Sub

    ''' <summary>
    ''' Removes the selected contacts from the database after a Sim/Não confirmation whose default
    ''' button is Não. With nothing selected, it shows a notice with focus returning to the delete
    ''' button.
    ''' </summary>
    Private Sub B_Apagar_Contato_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Contato.Click

        Dim Dlg_Apagar_Contato As Dialogo
        Dim ListaApagar As List(Of Agenda_Contatos)

        If Lista_Contatos.SelectedItems.Count = 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Remover", "Selecione ao menos um contato para remover.", , , , ,
                           Tamanhos_Dialogo_Modal.Pequeno, , Me.B_Apagar_Contato)
            Exit Sub
        End If

        ' Força carregamento dos contatos na listbox
        '
        DChecker.Forcar_Carregar(True)

        ' Apaga o item
        '
        ListaApagar = New List(Of Agenda_Contatos)(Lista_Contatos.SelectedItems.Cast(Of Agenda_Contatos))
        If ListaApagar IsNot Nothing Then
            If ListaApagar.Count > 0 Then
                Dlg_Apagar_Contato = New Dialogo(Tela_Raiz, Tela_Em_Si, "Remover",
                                                 "Deseja realmente remover do banco de dados o(s) contato(s) selecionado(s)?",
                                                 {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                                 False, "Não", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.B_Apagar_Contato)

                AddHandler Dlg_Apagar_Contato.Dialogo_Concluido, Sub(d, Args)

                                                                     If d.Botao_Selecionado = "Sim" Then

                                                                         ' Walks SelectedItems from last to first. Removing
                                                                         ' an entry from the bound list also drops it from
                                                                         ' the selection, which would shift later indexes in
                                                                         ' a forward loop.
                                                                         For x As Integer = Lista_Contatos.SelectedItems.Count - 1 To 0 Step -1
                                                                             _Controlador_Agenda.Controlador_Contatos.Lista.Remove(Lista_Contatos.SelectedItems(x))
                                                                         Next
                                                                         _Controlador_Agenda.Controlador_Contatos.Gravar_Lista()

                                                                         ' Atualizamos a view agenda, para que seja exibida na busca lateral
                                                                         _Controlador_Agenda.Envia_Propriedade_Alterada("Habilita_Botao_Telefones_Outros")

                                                                         ' When no contacts remain, focus goes to B_Novo
                                                                         ' after the dialog instead of back to the delete
                                                                         ' button.
                                                                         If _Controlador_Agenda.Controlador_Contatos.Lista.Count = 0 Then
                                                                             d.Retorno_Foco = Me.B_Novo
                                                                         End If

                                                                     End If
                                                                 End Sub
            End If
        End If

    End Sub

    ''' <summary>
    ''' Deletes the current agenda record after the delete permission check and a Sim/Não
    ''' confirmation. On success the delete is logged, tracking restarts and a new blank record
    ''' begins. A Falha_Insercao error sends focus to B_Voltar, and every other error sends it to
    ''' B_Apagar.
    ''' </summary>
    Private Sub B_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar.Click

        Dim Dlg_Apagar As Dialogo

        If Not S9_Funcoes.Seguranca.Classe_Segurancas.Consultar_Seguranca(Usuario_Atual.Instancia.Ordem, "Agenda", S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Excluir, B_Apagar) Then
            Exit Sub
        End If

        Dlg_Apagar = New Dialogo(Tela_Raiz, Tela_Em_Si, "Apagar", "Deseja apagar esse registro?",
                  {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Pequeno)

        AddHandler Dlg_Apagar.Dialogo_Concluido, Sub(d, Args)

                                                     ' Não returns focus to the delete button and keeps
                                                     ' the record.
                                                     If d.Botao_Selecionado = "Não" Then
                                                         B_Apagar.Focus()
                                                         Exit Sub
                                                     End If

                                                     Dim Registro As String

                                                     Try

                                                         ' The label is built before Apagar_Linha, so the log
                                                         ' names the removed record's order and name.
                                                         Registro = CStr(Controlador_Agenda.Linha.Ordem) & " - " & Controlador_Agenda.Linha.Nome
                                                         Controlador_Agenda.Apagar_Linha()
                                                         Grava_Log("Apagou registro: " & Registro, Funcoes_Util_Dados.Tipo_Log.Excluir)
                                                         ' Restarting the checker before B_Novo_Click keeps
                                                         ' Novo's unsaved-changes prompt from appearing for
                                                         ' the record just deleted.
                                                         DChecker.Start()
                                                         B_Novo_Click()

                                                     Catch Ex As JaltaRio_Classe_Dados.Excecoes.Falha_Insercao

                                                         Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Ex.Message, , , , ,
                                                                        Tamanhos_Dialogo_Modal.Pequeno, , B_Voltar)

                                                     Catch Ex As JaltaRio_Classe_Dados.Excecoes.Falha_Exclusao

                                                         Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Ex.Mensagem_Geral, , , , ,
                                                                        Tamanhos_Dialogo_Modal.Pequeno, , B_Apagar)

                                                     Catch Ex As Exception

                                                         Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Ex.Message, , , , ,
                                                                        Tamanhos_Dialogo_Modal.Pequeno, , B_Apagar)

                                                     End Try

                                                 End Sub

    End Sub

    ''' <summary>
    ''' Handles the dialog held in _Dlg_Apagar. Only Sim deletes through the controller's Apagar. A
    ''' failure shows the message and keeps the line; success clears it with Nova_Linha.
    ''' </summary>
    Private Sub _Dlg_Apagar_Dialogo_Concluido(ByVal Dialogo As Dialogo, ByVal e As Dialogo_Concluido_EventArgs) Handles _Dlg_Apagar.Dialogo_Concluido

        Dim Msg As String

        If Dialogo.Botao_Selecionado <> "Sim" Then Exit Sub

        Try

            _Controlador_Agenda.Apagar()

        Catch Ex As Exception

            Msg = Ex.Message
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro ao remover",
                                   "Houve o erro abaixo ao excluir o item da agenda:" & vbNewLine & vbNewLine & Msg,
                                   , , , , Tamanhos_Dialogo_Modal.Pequeno)

            Exit Sub

        End Try

        _Controlador_Agenda.Nova_Linha()

    End Sub

    ''' <summary>
    ''' Dispatches the options menu by the key of the clicked item. CONFIGURAR_TELA does nothing
    ''' here. MENU_ANIVERSARIANTES opens the birthdays overlay and wires its close and select
    ''' events.
    ''' </summary>
    Private Sub Menu_Opcoes_Click(sender As Object, e As RoutedEventArgs)

        ' chamada do menu de opções do escritorio
        '
        Dim Menu_Clicado As String = Funcoes.Menus.Retorna_Menu_Clicado(e.OriginalSource)

        Select Case Menu_Clicado

            Case "CONFIGURAR_TELA"

            Case "MENU_ANIVERSARIANTES"

                Dim Tela As New UC_Tela_Agenda_Aniversariantes_Mes
                Modulo_Animacoes.Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si)

                ' fecha tela de aniversariantes
                '
                AddHandler Tela.Fechou_Tela, Sub()

                                                 Area_Busca.Focus()
                                             End Sub

                ' seleciona item da tela de aniversariantes
                '
                AddHandler Tela.Selecionou_Item, Sub(Ordem As Integer)

                                                     ' A birthday pick loads that record by order only
                                                     ' after the unsaved-changes check. Ordem = Nothing
                                                     ' compares with 0, so a zero order is ignored.
                                                     If Not DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then
                                                         Exit Sub
                                                     End If

                                                     If Ordem = Nothing Then
                                                         Exit Sub
                                                     End If

                                                     Editar(Ordem, Usar_Ordem:=True)

                                                 End Sub

        End Select


    End Sub

#End Region

#Region "Cadastrar Areas"
    ''' <summary>
    ''' Called when the group overlay closes. With Usar_Novo set and non-blank text, the group name
    ''' is added to the controller's list. The overlay is hidden either way, and text of only spaces
    ''' counts as blank because of Trim.
    ''' </summary>
    Public Sub Remove_Novo_Grupo(ByVal Usar_Novo As Boolean)


        If Usar_Novo And (Not Trim(_UC_Novo_Grupo.Grupo.Text) = "") Then
            _Controlador_Agenda.Adiciona_Item_Lista_Grupos(_UC_Novo_Grupo.Grupo.Text)
        End If

        Modulo_Animacoes.Ocultar_Tela(_UC_Novo_Grupo)


    End Sub
#End Region

#Region "CEP"
    ''' <summary>
    ''' Opens the CEP lookup seeded with the typed CEP. A new overlay is created each time, and
    ''' WithEvents moves the event handlers to it.
    ''' </summary>
    Private Sub CEP_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles CEP.Clicou_Lupa

        _UC_Cep = New UC_CEP(Estilo_Borda_Fundo_Modulos.Escritorio)
        _UC_Cep.Exibir_Tela_Cep(Tela_Raiz, Tela_Em_Si, CEP, CEP.Text)

    End Sub
    ''' <summary>
    ''' Copies the chosen address into the current line. Endereco keeps at most the first 50
    ''' characters of Tipo_Endereco; a 60-character value, for example, keeps characters 1 to 50.
    ''' </summary>
    Private Sub UC_CEP_Concluiu_Pesquisa(ByVal Logradouro As Logradouros_Detalhe) Handles _UC_Cep.Concluiu_Pesquisa_Cep

        ' recebe retorno do CEP
        With Me._Controlador_Agenda
            .Linha.Cep = Logradouro.Cep
            .Linha.Endereco = Left(Logradouro.Tipo_Endereco, 50)
            .Linha.Bairro = Logradouro.Bairro
            .Linha.Cidade = Logradouro.Cidade
            .Linha.UF = Logradouro.Estado
        End With

    End Sub
    ''' <summary>
    ''' Puts focus back on the CEP field when the lookup overlay closes.
    ''' </summary>
    Private Sub _UC_Cep_Fechou_Tela() Handles _UC_Cep.Fechou_Tela

        Call CEP.Focus()

    End Sub
#End Region

    'função setar foco
    Public Sub Setar_Foco(Optional ByVal Procura_Codigo As Object = 0,
                                  Optional ByVal Ignorar_Foco As Boolean = False) Implements ITela_Edicao_Local.Setar_Foco
        ' Always focuses Area_Busca; both parameters are ignored.
        Area_Busca.Focus()
    End Sub

#Region "Nome"
    ''' <summary>
    ''' Warns once about a duplicate name, and only for a record not yet saved (Ordem = Nothing,
    ''' which is 0). A non-empty result from Verifica_Nome_Repitido sets the attention message and
    ''' suppresses further checks until the text changes.
    ''' </summary>
    Private Sub Nome_LostFocus(sender As Object, e As RoutedEventArgs) Handles Nome.LostFocus
        Dim Agendado_Repitido As String

        If _Msg_Nome_Repitido Then Exit Sub

        If Controlador_Agenda.Linha.Ordem = Nothing Then
            Agendado_Repitido = Controlador_Agenda.Verifica_Nome_Repitido(Nome.Text)
            If Not Agendado_Repitido = String.Empty Then
                Nome.Mensagem_Atencao = "Nome já está sendo utilizado por outro contato."
                _Msg_Nome_Repitido = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Any edit lets the duplicate check run again on the next focus loss.
    ''' </summary>
    Private Sub Nome_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Nome.TextChanged
        _Msg_Nome_Repitido = False
    End Sub
#End Region

    ''' <summary>
    ''' Starts the report search for the current line's order and then shows the waiting overlay.
    ''' The report itself opens from the Pesquisa_Concluida handler, and the overlay is shown even
    ''' when the search call throws.
    ''' </summary>
    Private Sub B_Imprimir_Click(sender As Object, e As RoutedEventArgs) Handles B_Imprimir.Click
        ' chamada na impressao direta para a fichinha

        Dim Ordem As Long = _Controlador_Agenda.Linha.Ordem

        Try
            _Pesquisa_Agenda.Pesquisar_Agenda(Ordem)

        Catch ex As Exception
            ' nao fazer nada para funcionar
        End Try

        Modulo_Animacoes.Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 100)

    End Sub

#Region "Cidade"

    ''' <summary>
    ''' Opens the city search on Down arrow, but only when the corporate feature and the filial's
    ''' Busca_Cidade_SetaBaixo setting are both on. Other keys pass through untouched.
    ''' </summary>
    Private Sub Cidade_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Cidade.PreviewKeyDown

        If Ambiente.Seguranca.Habilita_Corporate = False Then Exit Sub

        ' para busca de cidades
        '
        Select Case e.Key
            Case Key.Down
                If Not Ambiente.Filial_Atual.Instancia.Busca_Cidade_SetaBaixo Then Exit Sub

                ' Lists cities with positive Ordem and a non-empty name, seeded with the text
                ' typed in Cidade, ordered by Cidade, with Cidade and Estado columns 300 and 100
                ' wide.
                _Busca_Cidades = New S9_Utilitarios_Dados.Tela_Busca_Basicos(Of S9_Classe_Dados.Cidades, S9_Classe_Dados.Cidades)(
                                             Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Cidades - Busca",
                                             UF, , Cidade.Text, ,
                                             Function(A) A.Ordem > 0 And A.Cidade <> "",
                                             {"Cidade", "UF", "Ordem"}, "Cidade",
                                             {"Cidade", "Estado"}, {300, 100}, New Thickness(200, 50, 200, 50),
                                             Cidade, False, False, , , Estilo_Borda_Fundo_Modulos.Escritorio,
                                             0, True, True, True)


        End Select

    End Sub

    Private WithEvents _Busca_Cidades As S9_Utilitarios_Dados.Tela_Busca_Basicos(Of S9_Classe_Dados.Cidades, S9_Classe_Dados.Cidades)

    ''' <summary>
    ''' Only the first selected city is used, and it sets both the city and its UF on the line. An
    ''' empty list would throw on First.
    ''' </summary>
    Private Sub _Busca_Cidades_Selecionou_Cidade(ByVal Cidade_Selecionada As List(Of S9_Classe_Dados.Cidades)) Handles _Busca_Cidades.Selecionou_Entidade
        Tela_Pai.Controlador.Linha.Cidade = Cidade_Selecionada.First.Cidade
        Tela_Pai.Controlador.Linha.UF = Cidade_Selecionada.First.UF
    End Sub

#End Region

    ''' <summary>
    ''' Runs when the report search finishes. An error shows a dialog and then moves focus to the
    ''' next control. Otherwise the waiting overlay is shown, and its callback opens the report with
    ''' focus set to return to B_Imprimir.
    ''' </summary>
    Private Sub _Pesquisa_Agenda_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles _Pesquisa_Agenda.Pesquisa_Concluida

        e.Handled = True

        If e.Exception IsNot Nothing Then
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, , , , ,
                                 Tamanhos_Dialogo_Modal.Pequeno, , ,
                                 Sub()
                                     MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                                 End Sub)

            Exit Sub
        End If

        Modulo_Animacoes.Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, , , , New Animacoes.Opacidade_CallBack(Async Sub()

                                                                                                                          ' The Task.Run body only queues work to the
                                                                                                                          ' dispatcher, so the logo read and the report
                                                                                                                          ' opening still happen on the UI thread, on a later
                                                                                                                          ' dispatcher turn.
                                                                                                                          Await Task.Run(Sub()
                                                                                                                                             Me.Dispatcher.BeginInvoke(Sub()
                                                                                                                                                                           Dim Logotipo As String = Filial_Atual.Instancia.Logotipo_Pequena
                                                                                                                                                                           Relatorio.Retorno_Foco = B_Imprimir
                                                                                                                                                                           _Pesquisa_Agenda.Abrir_Relatorio_Agenda()
                                                                                                                                                                       End Sub)
                                                                                                                                         End Sub)

                                                                                                                      End Sub))

    End Sub

    ''' <summary>
    ''' Writes a detail-level office log entry tagged with this screen, the current line's Ordem and
    ''' the current filial. For a delete, the Ordem is whatever the line holds after Apagar_Linha,
    ''' while the description carries the label captured earlier.
    ''' </summary>
    Public Sub Grava_Log(ByVal Descricao As String, ByVal Tipo As S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log)

        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Escritorio, Tela_Enum,
                                      Tipo, Funcoes_Util_Dados.Nivel_Log.Detalhamento, Descricao, _Controlador_Agenda.Linha.Ordem,,, Filial_Atual.Instancia.Ordem)

    End Sub

    ''' <summary>
    ''' Sets _Impressao_Tela before building the XAML tree. The controller, bindings and dirty
    ''' checker are wired later, by Configura.
    ''' </summary>
    Public Sub New()

        Dim Usar_Impressao_Tela As Boolean = True

        If Usar_Impressao_Tela Then
            _Impressao_Tela = True
        End If

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
