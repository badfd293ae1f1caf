' Edits one tax class record (Classe_Imposto) for either entry or exit operations, together with
' its list of configured operations, and lets the user copy operations from another class or
' change the record's code. Configura takes the Classe_Classe_Imposto controller from the parent
' search screen, or creates one when there is none, and creates the DirtyChecker over Grid_Host.
' The Loaded handler then starts that checker. Novo and Editar load a row into Controlador.Linha,
' and the save button's validation event writes it and its logs. Every handler reads and writes
' the shared Controlador and _DChecker. Configura must therefore run before the screen loads, and
' the standalone path through Exibir_Sem_Tela_Busca does this by calling Configura(Nothing).
Imports System.ComponentModel
Imports System.Data.Common
Imports System.Data.Entity.Migrations
Imports System.Data.SqlClient
Imports System.Printing
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports JaltaRio_Classe_Dados.Excecoes
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Excecoes
Imports S9_Classes
Imports S9_Classes.Enumerador
Imports S9_DirtyChecker
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Utilitarios_Dados
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado
Imports JaltaRioControls
Imports JaltaRio_Funcoes.Teclado
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados.Util.Log
Imports S9_Classe_Dados.Util.Log.[Enum]

Public Class Tela_Classes_Impostos
    Implements ITela_Edicao_Local
    Implements ITela_Pai_Menu_Fiscal

#Region "Pro códigos digitados serem válidos, precisam apertar o botão gravar"

    ''' <summary>
    ''' Starts as the entry-operation value. Configura switches it to the exit value when the
    ''' controller's Tipo_Operacao is Saida. The F1 help and Grava_Log read it.
    ''' </summary>
    Private _Tela_Enum As Tela_Origem_Logs = Tela_Origem_Logs.Tela_Classes_Impostos_de_Entrada_v2

    Public ReadOnly Property Tela_Enum As Tela_Origem_Logs
        Get
            Return _Tela_Enum
        End Get
    End Property

    ''' <summary>
    ''' Picks the log-v2 screen from the controller's current Tipo_Operacao on each read. The
    ''' code-change log in Confirmou_Alteracao_Codigo uses it.
    ''' </summary>
    Private ReadOnly Property Tela_Enum_Log_V2 As Telas
        Get
            If Controlador.Tipo_Operacao = Tipos_Operacao.Entrada Then
                Return Telas.Classes_De_Impostos_Entrada
            Else
                Return Telas.Classes_De_Impostos_Saida
            End If
        End Get
    End Property
#End Region

#Region "Fechar Tela"

    ''' <summary>
    ''' Raised only in standalone mode, from the hide-animation callback in
    ''' Botoes_Controle_Tela_Antes_Fechar, after the screen has been hidden.
    ''' </summary>
    Public Event Fechou_Tela()
#End Region

    ''' <summary>
    ''' Carries the saved row. When the name-in-use warning dialog is shown, it is raised when that
    ''' dialog finishes. Otherwise it is raised only when the screen was opened without a search
    ''' screen.
    ''' </summary>
    Public Event Gravou(ByVal Classe_Imposto As Classe_Imposto)
    ''' <summary>
    ''' Raised at the end of the UI callback in Editar, after focus and the inactive tab are set.
    ''' Menu_Opcoes_Clientes_Click subscribes to it for a while so that a deferred menu click runs
    ''' again.
    ''' </summary>
    Public Event Editar_Terminou()
    ''' <summary>
    ''' When True, Busca_Lateral_Preparando_Para_Mover cancels every move of the side list.
    ''' </summary>
    Private _Editando As Boolean = False
    Private _Avisado_Nome As Boolean
    ''' <summary>
    ''' Watches the controls under Grid_Host. Its DirtyChanged event drives B_Gravar.IsEnabled.
    ''' Start is called after each load or save so that the current values become the clean state.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker
    ''' <summary>
    ''' Created again for each code change. WithEvents lets Cancelou_Alteracao_Codigo and
    ''' Confirmou_Alteracao_Codigo handle it.
    ''' </summary>
    Private WithEvents _UC_Altera_Codigo As UC_Classes_Impostos_Altera_Codigo
    ''' <summary>
    ''' Holds the confirmation for copying operations from another class. Keeping it in a WithEvents
    ''' field is what wires _Dialogo_Copiar_Dialogo_Concluido to it.
    ''' </summary>
    Private WithEvents _Dialogo_Copiar As Dialogo
    ''' <summary>
    ''' The search screen used to pick the source class for the copy. Its Terminou_Pesquisa event
    ''' starts the copy.
    ''' </summary>
    Private WithEvents _Pesquisa_Classe_Impostoa As Tela_Busca_Simples(Of S9DbContext, Classe_Imposto, Classe_Imposto, Classe_Classe_Imposto, Tela_Classes_Impostos)
#Region "Propriedades"

    Private _Controlador As Classe_Classe_Imposto
    ''' <summary>
    ''' The same controller instance the parent search screen holds, when there is one, so both
    ''' screens see the same Linha and operation lists.
    ''' </summary>
    Public Property Controlador As Classe_Classe_Imposto
        Get
            Return _Controlador
        End Get
        Set(value As Classe_Classe_Imposto)
            _Controlador = value
        End Set
    End Property
    Private _Tela_Busca As Tela_Busca_Simples(Of S9DbContext, Classe_Imposto, Classe_Imposto, Classe_Classe_Imposto, Tela_Classes_Impostos)
    Public Property Tela_Busca As Tela_Busca_Simples(Of S9DbContext, Classe_Imposto, Classe_Imposto, Classe_Classe_Imposto, Tela_Classes_Impostos)
        Get
            Return _Tela_Busca
        End Get
        Set(value As Tela_Busca_Simples(Of S9DbContext, Classe_Imposto, Classe_Imposto, Classe_Classe_Imposto, Tela_Classes_Impostos))
            _Tela_Busca = value
        End Set
    End Property
    ''' <summary>
    ''' True only after Exibir_Sem_Tela_Busca. It lets Novo run without a search screen, routes
    ''' closing through the hide animation, and makes a save raise Gravou.
    ''' </summary>
    Private Property Abriu_Sem_Tela_Busca As Boolean
        Get
            Return _Abriu_Sem_Tela_Busca
        End Get
        Set(value As Boolean)
            _Abriu_Sem_Tela_Busca = value
        End Set
    End Property

    Private _Abriu_Sem_Tela_Busca As Boolean

#End Region

    ''' <summary>
    ''' Casts the parent to the concrete search type. A Nothing parent gives a fresh controller,
    ''' which is the standalone path. Controla_Operacoes is turned on and the side list is bound to
    ''' the controller. The help/log enum follows Tipo_Operacao as it is at this moment. The
    ''' DirtyChecker is created here, not in Loaded, so Loaded can start it.
    ''' </summary>
    Public Sub Configura(ByVal Tela_Pai As Tela_Busca_Simples) Implements ITela_Edicao_Local.Configura
        'Traz o Pai para podermos usar o Evento e o Objeto Principal
        _Tela_Busca = CType(Tela_Pai, Tela_Busca_Simples(Of S9DbContext, Classe_Imposto, Classe_Imposto, Classe_Classe_Imposto, Tela_Classes_Impostos))
        If Not _Tela_Busca Is Nothing Then
            _Controlador = _Tela_Busca.Controlador
        Else
            _Controlador = New Classe_Classe_Imposto
        End If

        _Controlador.Controla_Operacoes = True
        Busca_Lateral.DataContext = Controlador
        ' Only Saida changes the enum. Any other value keeps the entry default set on the field.
        If Controlador.Tipo_Operacao = Tipos_Operacao.Saida Then
            _Tela_Enum = Tela_Origem_Logs.Tela_Classes_Impostos_de_Saida_v2
        End If

        'Dirty Checker
        _DChecker = New DirtyChecker
        _DChecker.Container = Grid_Host
    End Sub

    ''' <summary>
    ''' WPF can raise Loaded each time the element enters the visual tree. The Static flag, kept per
    ''' instance, makes this setup run once, so the fiscal menu is never added to the grid twice.
    ''' </summary>
    Private Sub Tela_Classes_Impostos_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        'Garante que o Loaded só será executado uma vez
        Static Tela_Carregada As Boolean = False


        If Tela_Carregada Then Exit Sub

        Tela_Carregada = True

        ' Focus is set first, then the menu is added. The dirty checker starts last so that the
        ' values present after loading form its baseline.
        Setar_Foco()
        'Adicionando os menus

        Grid_Host_Menu_Fiscal.Children.Add(Menu_Fiscal)
        'Dirty Checker
        _DChecker.Start()
    End Sub

    ''' <summary>
    ''' Shows the screen on its own, with no search screen behind it. The side list, delete and
    ''' search buttons are hidden, only the close button is kept, and the new button's visibility
    ''' comes from the caller. Tipo_Operacao is assigned after Configura has run.
    ''' </summary>
    Public Sub Exibir_Sem_Tela_Busca(ByVal Container As Grid, ByVal Container_Desabilitar As Grid, ByVal Tipo_Operacao As Tipos_Operacao, Optional Visibilidade_Botao_Novo As Visibility = Visibility.Collapsed)
        Me.Abriu_Sem_Tela_Busca = True
#Region "Configurando"

        '"Carrega" os dados do form
        Me.Configura(Nothing)

        Me.DataContext = Controlador


        'Não permitindo o uso de Chanfro
        Me.Botoes_Controle_Tela.Mostrar_Chanfro = False

        'Mostra somente o botão de Fechar
        Me.Botoes_Controle_Tela.Mostra_Fechar = True
        Me.Botoes_Controle_Tela.Mostra_Maximizar_Restaurar = False
        Me.Botoes_Controle_Tela.Mostra_Minimizar = False
        Me.Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False

        Me.Busca_Lateral.Visibility = Visibility.Collapsed
        Me.B_Apagar.Visibility = Visibility.Hidden
        Me.B_Novo.Visibility = Visibilidade_Botao_Novo
        Me.B_Buscar.Visibility = Visibility.Hidden
        Me.B_Gravar.Margin = New Thickness(0, 0, 0, 0)

        Me.MinHeight = 500
        Me.MinWidth = 880
        Me.Padding = New Thickness(5)

#End Region
        Me.Controlador.Tipo_Operacao = Tipo_Operacao

        ' Both containers are required to display the screen and start a new record. If either is
        ' Nothing, the screen is only configured, and the caller must show it and call Novo.
        If Container IsNot Nothing And Container_Desabilitar IsNot Nothing Then
            Exibir_Tela(Me, Container, Container_Desabilitar, True, 10, 0, True, Nothing, Nothing, True, Nothing)
            Novo()
        End If


    End Sub

    ''' <summary>
    ''' When the user refuses to discard pending changes, the close is cancelled. In standalone mode
    ''' the default close is cancelled too, and the screen is hidden with a 300 ms animation
    ''' instead, after which Fechou_Tela is raised.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        'Caso possua alterações pendentes
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
            e.Cancelar = True
        Else
            If Abriu_Sem_Tela_Busca Then
                e.Cancelar = True
                Ocultar_Tela(Me, 300, 0, True, Sub()
                                                    RaiseEvent Fechou_Tela()
                                                End Sub, False, Nothing)
            End If
        End If

    End Sub

    ''' <summary>
    ''' After the discard check, this screen is disabled and removed through the search screen, and
    ''' the search box gets focus. It needs _Tela_Busca, which is why standalone mode hides
    ''' B_Buscar.
    ''' </summary>
    Public Sub B_Buscar_Click() Handles B_Buscar.Click
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub
        Me.IsEnabled = False 'Desabilitar
        _Tela_Busca.Remove_Tela()
        _Tela_Busca.Buscar.Focus()
    End Sub

    ''' <summary>
    ''' Passes True so that pending changes are confirmed before the row is replaced.
    ''' </summary>
    Public Sub B_Novo_Click() Handles B_Novo.Click
        Novo(True)
    End Sub

    ''' <summary>
    ''' Templates index 0 means the list-box view of operations and index 1 means the data-grid
    ''' view. Exactly one selected operation in the active view is required. A new operation line is
    ''' created under the current class, filled from the selected view item, and then edited in the
    ''' configuration screen.
    ''' </summary>
    Private Sub B_Copiar_Para_Nova_Operacao_Click() Handles B_Copiar_Para_Nova_Operacao.Click
        If (Templates.SelectedIndex = 0 AndAlso LisBox_Operacoes_Cadastradas.SelectedItem Is Nothing) OrElse (Templates.SelectedIndex = 1 AndAlso DataGrid_Operacoes.SelectedItem Is Nothing) Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Copiar", "Selecione ao menos uma operação para copiar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Copiar_Para_Nova_Operacao, Nothing, "", TextAlignment.Center, False, True, False)
        ElseIf (Templates.SelectedIndex = 0 AndAlso LisBox_Operacoes_Cadastradas.SelectedItems.Count > 1) OrElse
           (Templates.SelectedIndex = 1 AndAlso DataGrid_Operacoes.SelectedItems.Count > 1) Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Copiar", "Selecione somente uma operação para copiar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Copiar_Para_Nova_Operacao, Nothing, "", TextAlignment.Center, False, True, False)
        Else

            Dim Entidade_Configuracao_Op As View_Classe_Imposto_Operacao = Nothing

            If Templates.SelectedIndex = 0 Then
                'Esta recebendo o objeto selecionado e não a base dele
                Entidade_Configuracao_Op = LisBox_Operacoes_Cadastradas.SelectedItem
            Else
                'Esta recebendo o objeto selecionado e não a base dele
                Entidade_Configuracao_Op = DataGrid_Operacoes.SelectedItem
            End If

            ' The new operation line is tied to the current class through its Ordem.
            Controlador.Controlador_Operacoes.Nova_Linha(Controlador.Linha.Ordem)
            'Preenchendo os dados a partir do objeto selecionado
            JaltaRio_Funcoes.Objetos.Transfere_Dados(Entidade_Configuracao_Op, Controlador.Controlador_Operacoes.Linha, {"Ordem", "Ordem_Operacao"}, Nothing, False)

            'Mudando o Tipo Operação que é usado na Tela
            Dim Tela_Config_CIOp As New Tela_Configurar_Classes_Impostos
            Tela_Config_CIOp.Configura(Me)
            Exibir_Tela(Tela_Config_CIOp, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Save pipeline. It checks permissions, snapshots the old values for the detailed log, saves,
    ''' warns about a duplicate name, restarts the dirty checker and writes the logs. Any failure
    ''' sets e.Ocorreu_Erro and shows a dialog whose focus goes to the offending field, or to B_Novo
    ''' for general errors.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(ByVal sender As Object, ByVal e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Dim Controle_Foco As Control = Nothing
        Controle_Foco = B_Novo 'Setando o controle de RetornarFoco.
        Try
            ' Ordem 0 marks an unsaved row. The flag is captured before Gravar_Linha, so the
            ' permission type and the log texts reflect whether the record was new when the save
            ' began.
            Dim Novo_Registro As Boolean = (Controlador.Linha.Ordem = 0)

            ' The permission key depends on Saida or Entrada. The action is Incluir for new rows
            ' and Alterar for existing ones. A denial ends the save as an error.
            If Not Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, If(Controlador.Tipo_Operacao = Tipos_Operacao.Saida, "Classes_Impostos_Saida", "Classes_Impostos_Entrada"), If(Novo_Registro, Seguranca.Classe_Segurancas.Tipo_Funcao.Incluir, Seguranca.Classe_Segurancas.Tipo_Funcao.Alterar), B_Gravar, "", True) Then
                e.Ocorreu_Erro = True
                Exit Sub
            End If


            'Em instancias acima de 7.06 a gravação v2 mais detalhada estará ativa. Desta forma precisamos passar pela rotina abaixo de registrar os valores originais.
            'Registrar os valores antigos só faz sentido caso seja uma edição de registro.
            Dim Gravar_Log_V2_Mais_Detalhado As Boolean = Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado And Controlador.Linha.Ordem > 0
            ' The snapshot is taken only when the branch has detailed logging enabled and the row
            ' already exists, because a new row has no old values to compare.
            Dim Log_V2_Detalhado As New Funcoes_Util_Dados.Log_Detalhado
            ' Must run before Gravar_Linha so that the change tracker still holds the original
            ' values.
            If Gravar_Log_V2_Mais_Detalhado Then Log_V2_Detalhado.Registrar_Valores_Antigos(Of Classe_Imposto)(Controlador.Linha, Me.Controlador.Contexto_Linha.ChangeTracker) 'Tabela principal camada de dados.

            Controlador.Gravar_Linha()
            Dim Dialogo As Dialogo = Nothing

            ' Nome_LostFocus sets this warning when a new record's name is already used by another
            ' code. The save still goes through, and Gravou waits for the user to close the
            ' warning.
            If Nome.Mensagem_Atencao <> String.Empty Then
                Dialogo = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", Nome.Mensagem_Atencao, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nome, False, "", True, False)
                AddHandler Dialogo.Dialogo_Concluido, Sub(s, args)
                                                          RaiseEvent Gravou(Controlador.Linha)
                                                      End Sub
            End If

            ' Without a warning dialog, Gravou is raised here only in standalone mode.
            If Dialogo Is Nothing Then
                If Abriu_Sem_Tela_Busca Then RaiseEvent Gravou(Controlador.Linha)
            End If


            'Desabilitando o código
            Codigo.IsEnabled = False
            'Dirty Checker
            _DChecker.Start()

            ' Clears the error marks left by an earlier failed attempt once the save has
            ' succeeded.
            Funcoes.Limpa_Mensagens_Erro(Grid_Host)
            If Ambiente.Filial_Atual.Instancia.Gravar_Log Then
                ' IIf returns Object, and the result is converted implicitly to String.
                Dim Grava_Texto_Acao As String = IIf(Novo_Registro, "Gravou um novo registro", "Alterou um registro")
                Grava_Log(Grava_Texto_Acao & " - Código " & Controlador.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Gravacao_Registro)
            End If

            ' The detailed log compares Codigo, Nome and Inativo against the snapshot, each with
            ' its display name. The screen value is the generic v2 one whatever the operation
            ' type.
            If Gravar_Log_V2_Mais_Detalhado Then
                Dim Lista_Valores_Comparar_Log As List(Of Classe_Detalhe_Valores_Comparar_Log) = New List(Of Classe_Detalhe_Valores_Comparar_Log)
                Lista_Valores_Comparar_Log.Add(New Classe_Detalhe_Valores_Comparar_Log() With {.Nome_Campo_Comparar = "Codigo", .Nome_Campo_Apresentar = "Código"})
                Lista_Valores_Comparar_Log.Add(New Classe_Detalhe_Valores_Comparar_Log() With {.Nome_Campo_Comparar = "Nome", .Nome_Campo_Apresentar = "Nome"})
                Lista_Valores_Comparar_Log.Add(New Classe_Detalhe_Valores_Comparar_Log() With {.Nome_Campo_Comparar = "Inativo", .Nome_Campo_Apresentar = "Inativo"})

                Log_V2_Detalhado.Gravar_Log_Detalhado(Funcoes_Util_Dados.Modulo_Log.Cadastros, Tela_Origem_Logs.Tela_Classes_Impostos_v2, Lista_Valores_Comparar_Log, " Registro " & Controlador.Linha.Codigo)
            End If

            ' The v2 log is written on every successful save, with the Gravar action. The text and
            ' the entry or exit screen follow the record's state and Tipo_Operacao.
            If Novo_Registro Then
                Dim Texto_Log As String = "Gravou o registro " & Controlador.Linha.Codigo
                Log.Escrever(Modulo.CADASTROS, If(Controlador.Tipo_Operacao = Tipos_Operacao.Saida, Telas.Classes_De_Impostos_Saida, Telas.Classes_De_Impostos_Entrada), Acao_Intermediario.Gravar, Texto_Log)
            Else
                Log.Escrever(Modulo.CADASTROS, If(Controlador.Tipo_Operacao = Tipos_Operacao.Saida, Telas.Classes_De_Impostos_Saida, Telas.Classes_De_Impostos_Entrada), Acao_Intermediario.Gravar, "Alterou o registro " & Controlador.Linha.Codigo)
            End If

        Catch ex As Campo_Obrigatorio_Branco
            ' A required field was empty. The matching field gets the message and becomes the
            ' focus target of the dialog. Only Código and Nome are mapped.
            e.Ocorreu_Erro = True
            Select Case ex.Nome_Campo
                Case "Código"
                    Controle_Foco = Codigo
                    Codigo.Mensagem_Erro = ex.Message
                Case "Nome"
                    Controle_Foco = Nome
                    Nome.Mensagem_Erro = ex.Message
                Case Else
                    Throw New NotImplementedException("Outras validacoes ainda nao implementadas")
            End Select

            Dim Dlg As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Controle_Foco, False, "", True, False)
            Dlg.Name = "Dialogo_Tela_Classes_Impostos_Erro_Nao_Gravado_Campo_Obrigatorio_Branco"


        Catch ex As Chave_Duplicada
            ' Duplicate key: the code field is marked and focused with the library's general code
            ' phrase.
            e.Ocorreu_Erro = True
            Codigo.Mensagem_Erro = ex.Frase_Geral_Codigo
            Dim Dlg As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Frase_Geral_Codigo, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Codigo, False, "", True, False)
        Catch ex As Exception
            ' Any other error keeps the default focus target, B_Novo, set at the start.
            e.Ocorreu_Erro = True
            Dim Dlg As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Controle_Foco, False, "", True, False)
            Dlg.Name = "Dialogo_Tela_Classes_Impostos_Erro_Nao_Gravado_Geral"
        End Try
    End Sub
    ''' <summary>
    ''' Works only while Codigo is empty, so a typed code is never replaced. The controller picks
    ''' the next code, and focus moves to Nome. The consult log is written only when the row has a
    ''' non-zero Ordem after the call.
    ''' </summary>
    Private Sub Codigo_Clicou_Proximo_Codigo(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Codigo.Clicou_Proximo_Codigo
        If Codigo.Text <> "" Then Exit Sub
        Controlador.Proximo_Codigo()
        Nome.Focus()
        If Ambiente.Filial_Atual.Instancia.Gravar_Log Then
            If Controlador.Linha.Ordem <> 0 Then
                Grava_Log("Buscou um registro - Código " & Controlador.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Consulta_Registro)
            End If
        End If

    End Sub

    ''' <summary>
    ''' The save button is enabled exactly while the dirty checker reports pending changes.
    ''' </summary>
    Private Sub _DChecker_DirtyChanged(sender As Object, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        Me.B_Gravar.IsEnabled = e.Dirty
    End Sub

    ''' <summary>
    ''' Asks for confirmation first. The code and log text are read before Apagar_Linha, so the logs
    ''' describe the deleted row. The checker is then restarted and a new blank record is opened.
    ''' Errors are shown with focus back on B_Apagar.
    ''' </summary>
    Private Sub Button_Apagar_Operacao_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar.Click
        Dim tca As New Tela_Confirmar_Apagar
        AddHandler tca.Confirmou_Exclusao, Sub()
                                               Try
                                                   Dim Codigo_Apagado As Integer = Controlador.Linha.Codigo
                                                   Dim Texto_Log As String = "Ordem:" & Controlador.Linha.Ordem & " Código:" & Controlador.Linha.Codigo & " Nome:" & Controlador.Linha.Nome
                                                   Controlador.Apagar_Linha()
                                                   Grava_Log("Apagou registro: " & Codigo_Apagado, Funcoes_Util_Dados.Tipo_Log.Exclusao_Registro)
                                                   If Controlador.Tipo_Operacao = Tipos_Operacao.Saida Then
                                                       Log.Escrever(Modulo.CADASTROS, Telas.Classes_De_Impostos_Saida, Acao_Basico.Apagar, Texto_Log)
                                                   Else
                                                       Log.Escrever(Modulo.CADASTROS, Telas.Classes_De_Impostos_Entrada, Acao_Basico.Apagar, Texto_Log)
                                                   End If
                                                   ' Restarting before B_Novo_Click makes its discard
                                                   ' check find no pending changes, so no prompt
                                                   ' appears after a delete.
                                                   _DChecker.Start()
                                                   B_Novo_Click()
                                               Catch ex As Exception
                                                   Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)
                                               End Try
                                           End Sub
        ' The confirmation screen receives the entry or exit permission key, matching the save's
        ' permission check.
        tca.Mostar(Tela_Raiz, Tela_Em_Si, If(Controlador.Tipo_Operacao = Tipos_Operacao.Saida, "Classes_Impostos_Saida", "Classes_Impostos_Entrada"), B_Apagar, True)
    End Sub

#Region "Código que deve ser copiado entre telas"

    ''' <summary>
    ''' Every key starts as handled. With Ctrl held down, every key stays handled, and only Ctrl+P
    ''' acts. Without Ctrl, only keys outside F1, F2, F5, Escape and F11 are passed on.
    ''' </summary>
    Private Sub Tela_Classes_Impostos_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True
        If IsKeyDown(Keyboard.PrimaryDevice, Teclas_Sistema.Ctrl) Then
            Select Case e.Key
                ' Ctrl+P asks for the next code only while the code field is editable, meaning no
                ' record has been saved or loaded into it.
                Case Key.P
                    If Codigo.IsEnabled Then
                        Codigo_Clicou_Proximo_Codigo(sender, e)
                    End If
                Case Else
                    'Nada
            End Select
        Else
            Select Case e.Key
                ' Caso clique em F1, tecla de ajuda a função ao lado será executada
                Case Key.F1
                    Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)
                ' Focus moves to the save button before saving so that the field being left runs
                ' its LostFocus logic first, such as the name-in-use check.
                Case Key.F2 ' Gravar
                    If B_Gravar.IsEnabled Then
                        B_Gravar.Focus()
                        B_Gravar.Gravar(False)
                    End If
                Case Key.F5 'Novo
                    If B_Novo.IsEnabled Then Novo(True)
                Case Key.Escape 'Fechar
                    ' Goes through the control's close, which raises Antes_Fechar and its
                    ' unsaved-changes check.
                    Botoes_Controle_Tela.Fechar()
                Case Key.F11
                    If B_Buscar.IsEnabled Then B_Buscar_Click()
                Case Else
                    e.Handled = False
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Loads a record by the typed code when the field loses focus. Moving to B_Novo or B_Buscar
    ''' skips the load. Moving to B_Gravar skips it only when Busca_Codigo_Repetido returns an empty
    ''' string, so the typed code is saved as a new record. For example, typing 15 and tabbing to
    ''' Nome calls Editar(15).
    ''' </summary>
    Private Sub Codigo_LostFocus() Handles Codigo.LostFocus
        ' Carregar o Registro de acordo com o Codigo
        If Not Codigo.IsEnabled Then Exit Sub
        If Not IsNumeric(Codigo.Text) Then Exit Sub
        ' Val of "0" or of a negative number is below 1, so those codes never trigger a lookup.
        If Val(Codigo.Text) < 1 Then Exit Sub

        If TypeOf Keyboard.FocusedElement Is Button Then
            Dim btns As String = CType(Keyboard.FocusedElement, Button).Name
            Select Case btns
                Case B_Novo.Name
                    Exit Sub
                Case B_Gravar.Name
                    If Controlador.Busca_Codigo_Repetido(Val(Codigo.Text)) = "" Then
                        ' Jumps past Editar so that the save runs on the row as it stands.
                        GoTo Pular_Validacao
                    End If
                Case B_Buscar.Name
                    Exit Sub
            End Select
        End If

        ' The text is passed as Procura_Codigo and is non-zero. If no record has that code, Editar
        ' neither resets the row nor shows the not-found dialog, and the typed code stays on the
        ' new record.
        Editar(Codigo.Text, True, Codigo.Text)
Pular_Validacao:
    End Sub


#End Region

#Region "Busca Lateral, Novo, Editar"

    ''' <summary>
    ''' Checks only unsaved rows. Busca_Nome_Repetido returns the code that uses the name, or 0. For
    ''' example, a result of 12 sets "O nome digitado já está em uso pelo código 12.", while 0
    ''' clears the warning. The save reads this warning.
    ''' </summary>
    Private Sub Nome_LostFocus() Handles Nome.LostFocus
        If Controlador.Linha.Ordem <> 0 Then Exit Sub
        Dim x As Integer = Controlador.Busca_Nome_Repetido(Nome.Text)
        If x = 0 Then
            Nome.Mensagem_Atencao = ""
            Exit Sub
        End If

        Nome.Mensagem_Atencao = "O nome digitado já está em uso pelo código " & x.ToString & "."
    End Sub

    Private Sub Nome_TextChanged() Handles Nome.TextChanged
        _Avisado_Nome = False
    End Sub

    ''' <summary>
    ''' Checked and Unchecked both play the inactive-tab animation, driven by the new check state.
    ''' </summary>
    Private Sub Inativo_Checked(sender As Object, e As RoutedEventArgs) Handles Inativo.Unchecked, Inativo.Checked
        Animar_Aba_Inativo(Inativo.IsChecked)
    End Sub

    ''' <summary>
    ''' Holds the deferred re-run of a menu click while Codigo's LostFocus and Editar finish. It is
    ''' Nothing when nothing is pending.
    ''' </summary>
    Dim Chama_Click_Menu_Item As Editar_TerminouEventHandler = Nothing
    ''' <summary>
    ''' If the menu is used while Codigo has focus and text, the click is deferred. A handler is
    ''' added to Editar_Terminou and focus moves off Codigo, so LostFocus runs Editar, whose end
    ''' calls this method again with Codigo no longer focused. The handler is removed after the menu
    ''' item is processed. If LostFocus does not reach Editar, it stays subscribed until the next
    ''' Editar_Terminou.
    ''' </summary>
    Private Sub Menu_Opcoes_Clientes_Click(sender As Object, e As RoutedEventArgs)
        'Caso uma tela de detalhe esteja aberta e seja utilizado o um menu, ele ira gravar o registro.
        'Desta forma é necessario sair do codigo do campo, para que ele execute o Lost Focus. Se estiver no campo codigo, não será executado.
        'Apois gravar, o Menu será exibido. Para que possa selecionar a opção, é executado o evento de click no campo Codigo não será executado.

        If Codigo.IsFocused And Codigo.IsEnabled And Codigo.Text.Trim.Length > 0 Then

            If Chama_Click_Menu_Item Is Nothing Then
                ' The lambda captures this call's event args, so the re-run resolves the same
                ' clicked menu from e.OriginalSource.
                Chama_Click_Menu_Item = Sub() Menu_Opcoes_Clientes_Click(Me, e)
                AddHandler Editar_Terminou, Chama_Click_Menu_Item
            End If

            Codigo.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
            Exit Sub
        End If

        ' Only the change-code menu item is acted on here. Any other item does nothing.
        Dim Menu_Clicado As String = Funcoes.Menus.Retorna_Menu_Clicado(e.OriginalSource)
        Select Case Menu_Clicado
            Case "MENU_ALTERAR_CODIGO"
                Menu_Alterar_Codigo_MouseDown()
            Case Else
                'Nada

        End Select

        If Not Chama_Click_Menu_Item Is Nothing Then
            RemoveHandler Editar_Terminou, Chama_Click_Menu_Item
            Chama_Click_Menu_Item = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Returns False without a search screen unless the screen is in standalone mode, or when the
    ''' user keeps pending changes. With Novo_Codigo 0, the dirty checker is paused while a new line
    ''' is created and restarted afterwards as the clean state. With a non-zero code, the current
    ''' line only gets that code and is not re-baselined. Returns True once the row is ready.
    ''' </summary>
    Public Function Novo(Optional Verificar_DChecker As Boolean = False,
                         Optional Novo_Codigo As Object = 0, Optional Ignorar_Foco As Boolean = False) As Boolean Implements ITela_Edicao_Local.Novo
        If _Tela_Busca Is Nothing AndAlso Not Abriu_Sem_Tela_Busca Then Return False
        ' Checkar se o Novo pode ser executado
        If Verificar_DChecker Then
            If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Return False
        End If

        Funcoes.Limpa_Mensagens_Erro(Me)

        'Escondendo a Mensagem "Gravado"
        B_Gravar.Ocultar_Gravado()

        Me.Busca_Lateral.Limpar(True)

        Codigo.IsEnabled = True

        If Novo_Codigo = 0 Then
            _DChecker.Pausado = True
            Controlador.Nova_Linha()
        End If
        ' With the default Novo_Codigo of 0, a new row starts with code 0.
        Controlador.Linha.Codigo = Novo_Codigo
        Setar_Foco(Novo_Codigo, Ignorar_Foco)

        Animar_Aba_Inativo(False)

        ' A screen not yet attached to any parent is shown through the search screen.
        If Me.Parent Is Nothing Then
            _Tela_Busca.Exibe_Tela_Edicao()
        End If

        ' Unpaused in both branches, so later edits are tracked again.
        _DChecker.Pausado = False
        If Novo_Codigo = 0 Then
            _DChecker.Start()
        End If

        Return True
    End Function

    ''' <summary>
    ''' Lookup runs on a worker thread. Usar_Ordem makes Acha1 search by Ordem, as the side list
    ''' does, instead of by the value typed in the code field. When nothing is found and
    ''' Procura_Codigo is 0, a UI callback clears the row and shows "O registro não foi
    ''' encontrado.". That callback is queued before the final one, so it runs first.
    ''' </summary>
    Public Async Sub Editar(Valor_Localizar As Object, Optional Volta_Primeira_Aba As Boolean = True, Optional Procura_Codigo As Object = 0, Optional Usar_Ordem As Boolean = False) Implements ITela_Edicao_Local.Editar


        Mouse.OverrideCursor = Cursors.Wait

        Await Task.Factory.StartNew(Sub()
                                        ' CInt turns the typed text into an integer, so "15"
                                        ' becomes 15.
                                        If Not Controlador.Acha1(CInt(Valor_Localizar), Usar_Ordem) Then
                                            Me.Dispatcher.BeginInvoke(New UiCallback(Sub()
                                                                                         If Procura_Codigo = 0 Then
                                                                                             Controlador.Nova_Linha()
                                                                                             Dialogo_Modal.Mostrar("Atenção", "O registro não foi encontrado.", B_Novo, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Medio)
                                                                                         End If
                                                                                     End Sub))
                                        End If
                                    End Sub)

        ' Runs after the lookup completes. It sets focus, shows or hides the inactive tab from the
        ' loaded row's Inativo, raises Editar_Terminou and re-enables the side list.
        Me.Dispatcher.BeginInvoke(New UiCallback(Sub()
#Region "Executando ao Encontrar um Registro"


                                                     Setar_Foco(Valor_Localizar)
                                                     Animar_Aba_Inativo(Controlador.Linha.Inativo)

                                                     RaiseEvent Editar_Terminou()


#End Region
                                                     Busca_Lateral.IsEnabled = True
                                                 End Sub))

        ' Reset as soon as the final callback is queued, not when it runs.
        Mouse.OverrideCursor = Nothing
    End Sub

    ''' <summary>
    ''' Rejects any typed character that Verifica_Tecla_Integer does not accept as part of an
    ''' integer, so Codigo only receives digit input.
    ''' </summary>
    Private Sub Codigo_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Codigo.PreviewTextInput
        If Funcoes.Verifica_Tecla_Integer(CChar(e.Text), False) = "" Then e.Handled = True
    End Sub

    ''' <summary>
    ''' A positive Procura_Codigo means a record was looked up, so focus goes to Nome, or to the
    ''' next control if Nome is disabled. Otherwise focus goes to Codigo when it is editable, else
    ''' to Nome with its text selected. Ignorar_Foco leaves focus untouched.
    ''' </summary>
    Public Sub Setar_Foco(Optional ByVal Procura_Codigo As Object = 0, Optional Ignorar_Foco As Boolean = False) Implements ITela_Edicao_Local.Setar_Foco
        If Ignorar_Foco Then Exit Sub
        If Procura_Codigo > 0 Then
            If Nome.IsEnabled Then
                Nome.Focus()
            Else
                Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
            End If
        ElseIf Codigo.IsEnabled Then
            Codigo.Focus()
        Else
            Nome.Focus()
            Nome.SelectAll()
        End If
    End Sub

    ''' <summary>
    ''' Cancels moves while the list is disabled or _Editando is set. Otherwise the move proceeds
    ''' only if the user discards pending changes, and then the dirty checker is paused for the
    ''' move.
    ''' </summary>
    Private Sub Busca_Lateral_Preparando_Para_Mover(sender As Object, ByRef e As Preparando_Para_MoverEventArgs) Handles Busca_Lateral.Preparando_Para_Mover
        If Not Me.Busca_Lateral.IsEnabled OrElse _Editando Then
            e.Cancelar_Mover = True
            Exit Sub
        End If

        ' Todo início de mover precisa confirmar
        e.Cancelar_Mover = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)
        If Not e.Cancelar_Mover Then _DChecker.Pausado = True
    End Sub

    ''' <summary>
    ''' Index -1 means the selection was cleared. After the discard check, reselecting the row
    ''' already loaded does nothing. Any other row is loaded by its Ordem with Usar_Ordem True,
    ''' staying on the current tab.
    ''' </summary>
    Private Sub Busca_Lateral_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Busca_Lateral.SelectionChanged
        If Not Me.Busca_Lateral.IsEnabled Then Exit Sub

        If Busca_Lateral.SelectedIndex <> -1 Then
            If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub

            If Controlador.Linha.Ordem = CType(Busca_Lateral.SelectedItem, Classe_Imposto).Ordem Then
                Exit Sub
            End If

            Editar(CType(Busca_Lateral.SelectedItem, Classe_Imposto).Ordem, False, 0, True)
        End If
    End Sub
#End Region

#Region "Operacoes"

    ''' <summary>
    ''' Only a double-click on an actual list item opens the edit.
    ''' </summary>
    Private Sub LisBox_Operacoes_Cadastradas_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles LisBox_Operacoes_Cadastradas.MouseDoubleClick
        If Not Funcoes.Verifica_Se_Clicou_ListBoxItem(e) Then Exit Sub
        B_Editar_Operacao_Click()
    End Sub

    ''' <summary>
    ''' A new operation line is created under the current class before the configuration screen
    ''' opens. Forcar_Carregar(True) is called on the dirty checker first.
    ''' </summary>
    Private Sub B_Adicionar_Operacao_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Operacao.Click
        'Forçando o carregamento para que a pessoa não possa apagar tudo após entrar em mais algum menu
        Controlador.Controlador_Operacoes.Nova_Linha(Controlador.Linha.Ordem)
        _DChecker.Forcar_Carregar(True)
        Dim Tela_Config_CIOp As New Tela_Configurar_Classes_Impostos
        Tela_Config_CIOp.Configura(Me)
        Exibir_Tela(Tela_Config_CIOp, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)


    End Sub

    ''' <summary>
    ''' Needs exactly one operation selected in the active view. The controller's operation line is
    ''' located by the view item's Ordem, so the configuration screen edits the controller's Linha
    ''' and not the view object. An Ordem not found throws.
    ''' </summary>
    Private Sub B_Editar_Operacao_Click() Handles B_Editar_Operacao.Click
        If (Templates.SelectedIndex = 0 AndAlso LisBox_Operacoes_Cadastradas.SelectedItems.Count <= 0) OrElse (Templates.SelectedIndex = 1 AndAlso DataGrid_Operacoes.SelectedItems.Count <= 0) Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Editar", "Selecione uma operação para editar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Editar_Operacao, Nothing, "", TextAlignment.Center, False, True, False)
        ElseIf (Templates.SelectedIndex = 0 AndAlso LisBox_Operacoes_Cadastradas.SelectedItems.Count > 1) OrElse
           (Templates.SelectedIndex = 1 AndAlso DataGrid_Operacoes.SelectedItems.Count > 1) Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Editar", "Selecione somente uma operação para editar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Editar_Operacao, Nothing, "", TextAlignment.Center, False, True, False)
        Else
            'Forçando o carregamento para que a pessoa não possa apagar tudo após entrar em mais algum menu
            _DChecker.Forcar_Carregar(True)
            Dim Entidade_Configuracao_Op As View_Classe_Imposto_Operacao = Nothing

            If Templates.SelectedIndex = 0 Then
                'Esta recebendo o objeto selecionado e não a base dele
                Entidade_Configuracao_Op = LisBox_Operacoes_Cadastradas.SelectedItem
            Else
                'Esta recebendo o objeto selecionado e não a base dele
                Entidade_Configuracao_Op = DataGrid_Operacoes.SelectedItem
            End If

            If Not Controlador.Controlador_Operacoes.Acha1(Function(O) O.Ordem = Entidade_Configuracao_Op.Ordem, Nothing, True) Then
                Throw New NullReferenceException("A linha selecionada não foi encontrada na base de dados.")
            End If

            'Mudando o Tipo Operação que é usado na Tela
            Dim Tela_Config_CIOp As New Tela_Configurar_Classes_Impostos
            Tela_Config_CIOp.Configura(Me)
            Exibir_Tela(Tela_Config_CIOp, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Needs at least one selection in the active view. After a Sim/Não confirmation whose default
    ''' is Não, each selected operation is removed from the controller's list by Ordem, the list is
    ''' written with Gravar_Lista_Sync, and the count is logged. For example, removing 3 operations
    ''' logs "Apagou 3 operação(ções) ...". When none are left, the dialog returns focus to the add
    ''' button.
    ''' </summary>
    Private Sub B_Apagar_Operacao_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Operacao.Click
        If (Templates.SelectedIndex = 0 AndAlso LisBox_Operacoes_Cadastradas.SelectedItems.Count <= 0) OrElse (Templates.SelectedIndex = 1 AndAlso DataGrid_Operacoes.SelectedItems.Count <= 0) Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Remover", "Selecione ao menos uma operação para remover.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Apagar_Operacao, Nothing, "", TextAlignment.Center, False, True, False)
        Else
            'Forçando o carregamento para que a pessoa não possa apagar tudo após entrar em mais algum menu
            _DChecker.Forcar_Carregar(True)
            Dim Dialogo_Val As New Dialogo(Tela_Raiz, Tela_Em_Si, "Remover", "Deseja realmente remover do banco de dados a(s) operação(ões) selecionada(s)?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Apagar_Operacao, False, "", True, False)

            AddHandler Dialogo_Val.Dialogo_Concluido, Sub(Dialogo As Dialogo, Args As Dialogo_Concluido_EventArgs)

                                                          If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

                                                          Dim View_Deletar As IEnumerable(Of View_Classe_Imposto_Operacao) = Nothing

                                                          If Templates.SelectedIndex = 0 Then
                                                              View_Deletar = LisBox_Operacoes_Cadastradas.SelectedItems.Cast(Of View_Classe_Imposto_Operacao)()
                                                          Else
                                                              View_Deletar = DataGrid_Operacoes.SelectedItems.Cast(Of View_Classe_Imposto_Operacao)()
                                                          End If

                                                          ' Cast over SelectedItems is deferred, so the Ordem
                                                          ' values are copied with ToList before Lista changes
                                                          ' under the bound controls.
                                                          Dim Lista_Ordens_Selecionados As List(Of Integer) = View_Deletar.Select(Function(Item) Item.Ordem).ToList
                                                          Dim Log_Operacao As String = "Apagou " &
                                                              Lista_Ordens_Selecionados.Count & " operação(ções) da Classe de Imposto Ordem:" &
                                                              Controlador.Linha.Ordem & " Código: " &
                                                              Controlador.Linha.Codigo & " Nome:" & Controlador.Linha.Nome

                                                          For Each ordem_select In Lista_Ordens_Selecionados
                                                              Controlador.Controlador_Operacoes.Lista.Remove((From Operacao As View_Classe_Imposto_Operacao In Controlador.Controlador_Operacoes.Lista
                                                                                                             Where Operacao.Ordem = ordem_select).FirstOrDefault)
                                                          Next

                                                          Controlador.Controlador_Operacoes.Gravar_Lista_Sync()

                                                          'Grava o Log
                                                          If Controlador.Tipo_Operacao = Tipos_Operacao.Saida Then
                                                              Log.Escrever(Modulo.CADASTROS, Telas.Classes_De_Impostos_Saida, Acao_Basico.Apagar, Log_Operacao)
                                                          Else
                                                              Log.Escrever(Modulo.CADASTROS, Telas.Classes_De_Impostos_Entrada, Acao_Basico.Apagar, Log_Operacao)
                                                          End If

                                                          'Verifica se existe pelo menos um Operações Cadastradas.
                                                          If Controlador.Controlador_Operacoes.Lista.Count = 0 Then
                                                              Dialogo.Retorno_Foco = B_Adicionar_Operacao
                                                              Exit Sub
                                                          End If
                                                      End Sub
        End If
    End Sub

    ''' <summary>
    ''' When the "Operação" column is re-sorted, its cell template switches to highlight the code if
    ''' the sort path is Codigo_Opercao, and the name otherwise.
    ''' </summary>
    Private Sub DataGrid_Operacoes_Alterou_Ordenacao(sender As Object, e As Alterou_OrdenacaoEventArgs) Handles DataGrid_Operacoes.Alterou_Ordenacao
        If TypeOf e.Coluna Is JaltaRioDataGridColuna_Template Then
            Dim Coluna As JaltaRioDataGridColuna_Template = CType(e.Coluna, JaltaRioDataGridColuna_Template)
            If e.Coluna.Header = "Operação" Then
                If e.SortMemberPath = "Codigo_Opercao" Then
                    Coluna.CellTemplate = CType(Me.FindResource("Template_Operacao_Destaque_Codigo"), DataTemplate)
                Else
                    Coluna.CellTemplate = CType(Me.FindResource("Template_Operacao_Destaque_Nome"), DataTemplate)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only a double-click on a grid cell opens the edit, not one on headers or empty space.
    ''' </summary>
    Private Sub DataGrid_Operacoes_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles DataGrid_Operacoes.MouseDoubleClick
        If Funcoes.Verifica_Se_Clicou_Celula_Grid(e) Then
            B_Editar_Operacao_Click()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' The record must be saved or loaded, because the copied operations attach to its Ordem. The
    ''' answer to the confirmation is handled in _Dialogo_Copiar_Dialogo_Concluido.
    ''' </summary>
    Private Sub B_Copiar_Classe_Imposto_Click(sender As Object, e As RoutedEventArgs) Handles B_Copiar_Classe_Imposto.Click

        If Controlador.Linha.Ordem = 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Encontre ou grave um registro.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Codigo, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        _Dialogo_Copiar = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", "Essa opção copiará as operações cadastradas de uma outra classe de imposto para a classe atual. Deseja continuar?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Copiar_Classe_Imposto, False, "", True, False)
    End Sub

    ''' <summary>
    ''' On Sim, opens a search of classes with the same operation type and a title matching it.
    ''' Ordem_Classe_Imposto_Desconsiderar is set to the current Ordem so the current class is not
    ''' offered as its own source.
    ''' </summary>
    Private Sub _Dialogo_Copiar_Dialogo_Concluido(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs) Handles _Dialogo_Copiar.Dialogo_Concluido
        If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

        Dim titulo As String = "Classes de Impostos de Entrada - Busca"
        If Controlador.Tipo_Operacao = Tipos_Operacao.Saida Then
            titulo = "Classes de Impostos de Saída - Busca"
        End If

        _Pesquisa_Classe_Impostoa = New Tela_Busca_Simples(Of S9DbContext, Classe_Imposto, Classe_Imposto, Classe_Classe_Imposto, Tela_Classes_Impostos)(
                    titulo,
                    New String() {"Busca_Simples"}, "", "", "Nome", Nothing, New RelatedOperationsView(), Nothing, False,
                    False, Nothing,
                    "Operações Configuradas",
                    "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Completa, Nothing, Nothing, Nothing, "", Nothing)


        _Pesquisa_Classe_Impostoa.Controlador.Tipo_Operacao = Controlador.Tipo_Operacao
        _Pesquisa_Classe_Impostoa.Controlador.Ordem_Classe_Imposto_Desconsiderar = Controlador.Linha.Ordem
        _Pesquisa_Classe_Impostoa.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, B_Gravar, "", New Thickness(),
                                                B_Copiar_Classe_Imposto, False, True, True, True, True)
    End Sub

    ''' <summary>
    ''' A cancelled search or a Nothing selection ends without copying.
    ''' </summary>
    Private Sub _Pesquisa_Classe_Impostoa_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Classe_Imposto) Handles _Pesquisa_Classe_Impostoa.Terminou_Pesquisa
        If Not Cancelado Then

            ' verifica se não selecionou nada
            'Evitamos tb que um objeto que não esta tracked possa ser passado pra alguma rotina, causando exception.
            If Entidade_Selecionada Is Nothing Then Exit Sub
            Copiar_Classe_Imposto(Entidade_Selecionada)

        End If
    End Sub
    ''' <summary>
    ''' The copy runs on a worker thread. After it, the controller's per-item error list is read. If
    ''' that list is non-empty, it is shown in the error list; otherwise focus returns to Nome.
    ''' </summary>
    Private Async Sub Copiar_Classe_Imposto(Classe_Origem As Classe_Imposto)

        Me.Mouse_Tempo_Execucao()

        Await Task.Factory.StartNew(Sub()
                                        Controlador.Controlador_Operacoes.Copia_Operacoes_Outra_Classe_Imposto(Classe_Origem)
                                    End Sub)

        ' Read after the await, once the copy has finished, so the list reflects this copy.
        Dim Copiar_Po_Erros As List(Of Exception) = Controlador.Controlador_Operacoes.Copiar_Classe_Impostos_Erros_Copiar_Po
        Me.Dispatcher.BeginInvoke(New UiCallback(Sub()
                                                     If Copiar_Po_Erros IsNot Nothing AndAlso Copiar_Po_Erros.Count > 0 Then
                                                         UC_Lista_Erro_Generico.Exibir(Copiar_Po_Erros, B_Copiar_Classe_Imposto, Tela_Raiz, Tela_Em_Si, "Copiar operações", Ambiente.Estilo_Borda_Fundo_Modulos.Padrao)
                                                     Else
                                                         Nome.Focus()
                                                     End If
                                                 End Sub))
    End Sub

    ''' <summary>
    ''' Reads Controlador.Linha's Ordem and Nome at call time. After Apagar_Linha it therefore logs
    ''' whatever row is current at that moment, while the description carries the captured code.
    ''' </summary>
    Public Sub Grava_Log(ByVal Descricao As String, Tipo As Funcoes_Util_Dados.Tipo_Log)
        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Cadastros, Tela_Enum, Tipo, Funcoes_Util_Dados.Nivel_Log.Chamada_De_Funcao, Descricao, Controlador.Linha.Ordem, 0, Controlador.Linha.Nome, Ambiente.Filial_Atual.Instancia.Ordem, 0, False)
    End Sub

    ''' <summary>
    ''' True plays the Desce_Inativo storyboard and False plays Sobe_Inativo, both looked up in the
    ''' screen's resources on each call.
    ''' </summary>
    Private Sub Animar_Aba_Inativo(Desce_Aba As Boolean)
        Dim sb As Storyboard = Nothing

        ' Recarrega o Storyboard de acordo com o Status
        If Desce_Aba Then
            sb = CType(Me.FindResource("Desce_Inativo"), Storyboard)
        Else
            sb = CType(Me.FindResource("Sobe_Inativo"), Storyboard)
        End If


        If sb Is Nothing Then Exit Sub

        sb.Begin()

    End Sub

    ''' <summary>
    ''' The permission is chosen by operation type. The record must have a non-zero Ordem. The
    ''' change-code control is filled with the current code and shown, with focus in its new-code
    ''' field.
    ''' </summary>
    Private Sub Menu_Alterar_Codigo_MouseDown()
        Dim Permissao_Acesso_Funcao As Boolean = False
        If Controlador.Tipo_Operacao = Tipos_Operacao.Saida Then
            Permissao_Acesso_Funcao = Controlador.Controlador_Permissoes.PODE_ALTERAR_CODIGO_CLASSES_IMPOSTOS_SAIDA
        Else
            Permissao_Acesso_Funcao = Controlador.Controlador_Permissoes.PODE_ALTERAR_CODIGO_CLASSES_IMPOSTOS_ENTRADA
        End If

        If Not Permissao_Acesso_Funcao Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar o código.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Novo, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        If Controlador.Linha.Ordem = 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Encontre ou grave um registro antes.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Codigo, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        _UC_Altera_Codigo = New UC_Classes_Impostos_Altera_Codigo(Me)

        _UC_Altera_Codigo.Codigo_Atual.Text = Controlador.Linha.Codigo

        Exibir_Tela(_UC_Altera_Codigo, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Sub() _UC_Altera_Codigo.Novo_Codigo.Focus(), Nothing, True, Nothing)
    End Sub

    ''' <summary>
    ''' Hides the change-code control and returns focus to Nome without saving.
    ''' </summary>
    Private Sub Cancelou_Alteracao_Codigo() Handles _UC_Altera_Codigo.Cancelou_Alteracao
        Ocultar_Tela(_UC_Altera_Codigo, 300, 0, True, Sub() Nome.Focus(), False, Nothing)
    End Sub


    ''' <summary>
    ''' The current and new codes are read before the control is hidden. The hide callback triggers
    ''' the save and then writes both logs with the old and new codes. The shown code does not check
    ''' the save's outcome before logging. B_Gravar is enabled first so the triggered save can go
    ''' ahead even if the dirty checker has not flagged the change.
    ''' </summary>
    Private Sub Confirmou_Alteracao_Codigo() Handles _UC_Altera_Codigo.Confirmou_Alteracao
        B_Gravar.IsEnabled = True
        Dim Codigo_Atual As String = _UC_Altera_Codigo.Codigo_Atual.Text
        Dim Codigo_Alterado As String = _UC_Altera_Codigo.Codigo_Alterado
        Ocultar_Tela(_UC_Altera_Codigo, 300, 0, True, Sub()
                                                          B_Gravar.Gravar(False)
                                                          B_Novo.Focus()

                                                          Dim Texto_Log_Alterou_Codigo As String = "Alterou código. Codigo Antigo: " & Codigo_Atual & " , Novo Código;" & Codigo_Alterado
                                                          Grava_Log(Texto_Log_Alterou_Codigo, Funcoes_Util_Dados.Tipo_Log.Alteracao_Registro_Objeto_Importante)
                                                          Log.Escrever(Modulo.CADASTROS, Tela_Enum_Log_V2, Acao_Basico.Editar, Texto_Log_Alterou_Codigo)
                                                      End Sub, False, Nothing)


    End Sub
#Region "Menu Fiscal"
    ''' <summary>
    ''' The Static local creates the menu once per instance on first access. The Loaded handler adds
    ''' that same instance to Grid_Host_Menu_Fiscal.
    ''' </summary>
    Public ReadOnly Property Menu_Fiscal As Menu_Fiscal_Conteudo Implements ITela_Pai_Menu_Fiscal.Menu_Fiscal
        Get
            Static _Menu_Fiscal As Menu_Fiscal_Conteudo = New Menu_Fiscal_Conteudo(Me) With {.Focusable = False}

            Return _Menu_Fiscal
        End Get
    End Property

    ''' <summary>
    ''' Comes from the search screen's Menu_Pai, so it needs Tela_Busca to be set.
    ''' </summary>
    Public ReadOnly Property Menu_Principal As JaltaRioControls.JaltaRioMenu_Principal Implements ITela_Pai_Menu_Fiscal.Menu_Principal
        Get
            Return Tela_Busca.Menu_Pai
        End Get
    End Property
    ''' <summary>
    ''' Maps the interface member onto this screen's own grid.
    ''' </summary>
    Private ReadOnly Property Tela_Em_Si_MF As Grid Implements ITela_Pai_Menu_Fiscal.Tela_Em_Si
        Get
            Return Tela_Em_Si
        End Get
    End Property

    Private ReadOnly Property Tela_Raiz_MF As Grid Implements ITela_Pai_Menu_Fiscal.Tela_Raiz
        Get
            Return Tela_Raiz
        End Get
    End Property

#End Region


End Class
