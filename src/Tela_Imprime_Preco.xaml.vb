' A WPF screen for editing saved price-printing configurations, which also produces a price query
' and exports scale files from the selected price table. The parent search screen
' (Tela_Busca_Simples) must call Configura first; it then drives the screen through Editar, Novo
' and Setar_Foco. Configura hands this screen the parent's Controlador, and all of them then share
' that object. Controlador holds the current record (Linha) and its database context. A
' DirtyChecker watches Grid_Host, and its DirtyChanged event enables B_Gravar, so programmatic
' loads pause the checker and restart it once the record is in place.
Imports System.Threading.Tasks
Imports System.Data.Entity
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados.Excecoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Dialogo_Modal
Imports S9_Funcoes.Seguranca
Imports S9_Utilitarios_Dados
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls

Public Class Tela_Imprime_Preco
    Inherits UserControl
    Implements ITela_Edicao_Local

#Region "Propriedades"
#Region "Interface ITela_Edicao_Local"
    ''' <summary>
    ''' Identifies this screen to the help lookup on F1 and to Grava_Log.
    ''' </summary>
    Public Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs = S9_Ambiente.Enumerador.Tela_Origem_Logs.Tela_Imprime_Preco

    ''' <summary>
    ''' Declared WithEvents so DChecker_DirtyChanged receives its events. The code calls Start after
    ''' each load, new record, save and delete, and sets Pausado around programmatic changes to the
    ''' record.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker
    Public ReadOnly Property DChecker As DirtyChecker
        Get
            Return Me._DChecker
        End Get
    End Property
#End Region

    Private _Configurando As Boolean
    ''' <summary>
    ''' Busy indicator shown by Editar while Acha1 runs. It is hidden by an animation whose
    ''' completion callback finishes the load.
    ''' </summary>
    Private _Espera_Circular As Espera_Circular
    ' ---------------------------------------------------------------------------------------------------------------------
    Public Controlador As New Classe_Imprime_Preco_Relatorio
    Private _Tela_Pai As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Configuracao_Imprimir_Precos, S9_Classe_Dados.Configuracao_Imprimir_Precos, Classe_Imprime_Preco_Relatorio, Tela_Imprime_Preco)

    Public ReadOnly Property Tela_Pai As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Configuracao_Imprimir_Precos, S9_Classe_Dados.Configuracao_Imprimir_Precos, Classe_Imprime_Preco_Relatorio, Tela_Imprime_Preco)
        Get
            Return Me._Tela_Pai
        End Get
    End Property

    ''' <summary>
    ''' Typed access to the user controls hosted in each tab. Other methods reach fields such as
    ''' Nome_Config through these.
    ''' </summary>
    Public ReadOnly Property UC_Geral As UC_Imprime_Preco_Geral
        Get
            Return Aba_Geral.UserControl
        End Get
    End Property

    Public ReadOnly Property UC_Opcoes As UC_Imprime_Preco_Opcoes
        Get
            Return Aba_Opcoes.UserControl
        End Get
    End Property

    Public ReadOnly Property UC_Mensagens As UC_Imprime_Preco_Mensagens
        Get
            Return Aba_Mensagens.UserControl
        End Get
    End Property

#End Region

#Region "Funções Padroes das Telas"
    ''' <summary>
    ''' The DataContext is set here so bindings have a source before Configura runs. The checker is
    ''' created and scoped to Grid_Host, but it is only started in Loaded.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()
        Me.DataContext = Controlador
        ' ------------------------------------------------------------------------------
        _DChecker = New DirtyChecker
        DChecker.Container = Grid_Host
    End Sub
#End Region

#Region "Eventos do Buscalateral"
    ' --------------------------------------------------
    ' Eventos da Tela
    ' --------------------------------------------------
    Private Sub Tela_Imprime_Preco_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front, and only Case Else gives it back. A listed key whose
        ' button is disabled is therefore still swallowed: F2 with B_Gravar disabled does nothing
        ' and does not bubble.
        e.Handled = True

        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

            Case Key.F2
                If Not B_Gravar.IsEnabled Then Exit Sub
                ' Focusing the button first takes focus away from the field being edited. That
                ' lets a text binding that updates on lost focus reach Controlador before Gravar
                ' runs.
                B_Gravar.Focus()
                B_Gravar.Gravar()
                Exit Sub

            Case Key.F5
                If Not B_Novo.IsEnabled Then Exit Sub
                ' Goes through Novo(True), so the user is asked before unsaved changes are
                ' discarded.
                B_Novo_Click()
                Exit Sub

            Case Key.F7
                If Not Slider_Menu.IsEnabled Then Exit Sub
                ' Printing is gated on the tab slider being enabled rather than on B_Imprimir.
                Imprimir()
                Exit Sub

            Case Key.F11
                B_Voltar_Click()
                Exit Sub

            Case Key.Escape
                ' Closing raises Antes_Fechar, handled below, which can cancel the close when
                ' there are unsaved changes.
                Botoes_Controle_Tela.Fechar()
                Exit Sub
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Tela_Imprime_Preco_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method keeps its value per instance. WPF can raise Loaded
        ' again each time the control re-enters the visual tree, but this body runs only once.
        Static _isLoaded As Boolean
        If _isLoaded Then
            Exit Sub
        End If

        _isLoaded = True
        ' --------------------------------------------------
        ' Coloca o dirty checker pra funcionar...
        ' --------------------------------------------------
        DChecker.Start()

        ' --------------------------------------------------
        ' Foco na primeira aba
        ' --------------------------------------------------
        UC_Geral.Nome_Config.Focus()
    End Sub
#End Region
    ' --------------------------------------------------
    ' Eventos do botões
    ' --------------------------------------------------
#Region "Eventos da Tela"

    ''' <summary>
    ''' Ocorreu_Erro starts as True and is set to False only after a successful save, so every early
    ''' exit or exception reports failure to B_Gravar.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        ' --------------------------------------------------
        ' Rotina padrao
        ' --------------------------------------------------
        e.Ocorreu_Erro = True
        ' --------------------------------------------------
        ' Controle de Segurança
        ' --------------------------------------------------
        Dim Campo As Object = Nothing

        Dim Msg_Erro As String = ""
        Dim Msg_Log As String

        ' Captured before Gravar_Linha so the log message reflects whether the record was new
        ' before saving, even if saving changes Ordem.
        Dim Inserindo = (Controlador.Linha.Ordem = 0)

        ' An unsaved record (Ordem 0) is checked against the Inserir permission and an existing
        ' one against Alterar. For example, Ordem 0 requires Inserir.
        If Not Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Imprimir_Precos", If(Controlador.Linha.Ordem = 0, Classe_Segurancas.Tipo_Funcao.Inserir, Classe_Segurancas.Tipo_Funcao.Alterar), B_Gravar) Then
            ' --------------------------------------------------
            ' Rotina Padrão
            ' --------------------------------------------------
            e.Ocorreu_Erro = True
            Exit Sub
        End If

        Try
            'tenta gravar (Classe Salva Objetos)
            Controlador.Gravar_Linha()
            ' -----------------------------------------------------
            ' Aviso que foi gravado...
            ' -----------------------------------------------------
            UC_Geral.Ocorreu_Alteracao_Lista.IsChecked = False

            DChecker.Start()
            e.Ocorreu_Erro = False

            If Inserindo Then
                Msg_Log = "Gravou impressão " & Controlador.Linha.Nome

                Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Movimento, S9_Classe_Dados.Util.Log.Enum.Telas.Relatorio_Precos, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Nenhuma, Msg_Log)
            Else
                Msg_Log = "Alterou impressão " & Controlador.Linha.Nome

                Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Movimento, S9_Classe_Dados.Util.Log.Enum.Telas.Relatorio_Precos, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Nenhuma, Msg_Log)
            End If
        Catch ex As Campo_Obrigatorio_Branco
            Msg_Erro = ex.Message

            Select Case ex.Nome_Campo
                Case "Nome Configuracao"
                    Campo = UC_Geral.Nome_Config
                    UC_Geral.Nome_Config.Mensagem_Erro = Msg_Erro
                Case "Espaco Entre Colunas"
                    Campo = UC_Geral.Espaco_Entre_Colunas
                    UC_Geral.Espaco_Entre_Colunas.Mensagem_Erro = Msg_Erro
                Case "Campos"
                    Campo = UC_Geral.Nome_Config
            End Select

            Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Msg_Erro,,,,, Tamanhos_Dialogo_Modal.PEQUENO,, Campo)
        Catch ex As Exception
            ' Campo is assigned only in the previous Catch, so here the dialog gets Nothing as its
            ' focus target.
            Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,,,,, Tamanhos_Dialogo_Modal.PEQUENO,, Campo)
        End Try
    End Sub

    Private Sub DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' B_Gravar is enabled exactly while the checker reports dirty, and the F2 shortcut relies
        ' on that state.
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub B_Novo_Click() Handles B_Novo.Click
        Novo(True)
    End Sub

    ''' <summary>
    ''' Must run before Editar or Novo, which both return early while _Tela_Pai is Nothing.
    ''' Busca_Lateral and the screen are rebound because their DataContext still points at the old
    ''' controller.
    ''' </summary>
    Public Sub Configura(Tela_Pai As Tela_Busca_Simples) Implements ITela_Edicao_Local.Configura
        _Tela_Pai = Tela_Pai
        Controlador = _Tela_Pai.Controlador         '   Instanciar o controlador de acordo com a classe do buscapadrão

        Busca_Lateral.DataContext = Controlador
        Me.DataContext = Controlador
    End Sub

    ''' <summary>
    ''' Pauses the checker and locks the lateral search while Acha1 loads the record behind the
    ''' spinner. On success, the spinner's hide callback shows the edit screen if needed, restarts
    ''' the checker and moves focus. On failure, it clears the flag, hides the spinner, unlocks the
    ''' search and unpauses.
    ''' </summary>
    Public Sub Editar(Valor_Localizar As Object, Optional Volta_Primeira_Aba As Boolean = True, Optional Procura_Codigo As Object = 0, Optional Usar_Ordem As Boolean = False) Implements ITela_Edicao_Local.Editar
        If _Tela_Pai Is Nothing Then Exit Sub

        DChecker.Pausado = True

        Busca_Lateral.IsEnabled = False

        Limpa_Mensagens_Erro(Me)
        ' -----------------------------------------------
        ' Oculta o gravado
        ' -----------------------------------------------
        B_Gravar.Ocultar_Gravado()
        _Espera_Circular = New Espera_Circular
        Modulo_Animacoes.Exibir_Tela(_Espera_Circular, Tela_Raiz, Tela_Em_Si, True, 200)

        If Controlador.Acha1(Valor_Localizar) Then
            '   Aguarda o IdealSoft_Editar aparecer na tela...
            Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 300, 0, True, Sub()
                                                                              ' A Nothing Parent means the screen is not hosted
                                                                              ' yet, so the parent is asked to display it.
                                                                              If Me.Parent Is Nothing Then _Tela_Pai.Exibe_Tela_Edicao()

                                                                              DChecker.Start()
                                                                              Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                                                                          End Sub, False)
        Else
            UC_Geral.Ocorreu_Alteracao_Lista.IsChecked = False

            Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 300, 0, True, Nothing, False)
            Busca_Lateral.IsEnabled = True

            DChecker.Pausado = False
        End If
    End Sub

    ''' <summary>
    ''' Returns False when there is no parent or the user declines to discard changes, and True
    ''' otherwise. With Novo_Codigo 0, a blank record is created while the checker is paused. Any
    ''' other Novo_Codigo keeps the current Linha and skips both Starts, only clearing messages,
    ''' search and flag.
    ''' </summary>
    Public Function Novo(Optional Verificar_DChecker As Boolean = False, Optional Novo_Codigo As Object = 0, Optional Ignorar_Foco As Boolean = False) As Boolean Implements ITela_Edicao_Local.Novo
        If _Tela_Pai Is Nothing Then Return False

        If Parent Is Nothing Then _Tela_Pai.Exibe_Tela_Edicao()

        If Verificar_DChecker Then
            ' Asks only when called with Verificar_DChecker True, as the button, F5 and delete
            ' paths do.
            If Not DChecker.Confirma_Cancelar_Alteracoes(B_Gravar) Then Return False
        End If

        Limpa_Mensagens_Erro(Me)
        B_Gravar.Ocultar_Gravado()
        Busca_Lateral.Limpar()

        If Novo_Codigo = 0 Then
            DChecker.Pausado = True

            Controlador.Nova_Linha()

            DChecker.Start()
        End If

        ' The flag is cleared before the second Start, so the checkbox change is already in place
        ' when the checker starts from the new record.
        UC_Geral.Ocorreu_Alteracao_Lista.IsChecked = False

        DChecker.Pausado = False

        If Novo_Codigo = 0 Then
            DChecker.Start()
        End If

        If Not Ignorar_Foco Then
            ' Ignorar_Foco suppresses only the tab switch; the name field is still focused below.
            Slider_Menu.Seleciona_UserControl(Of UC_Imprime_Preco_Geral)()
        End If

        UC_Geral.Nome_Config.Focus()

        Return True
    End Function

    Public Sub Setar_Foco(Optional Valor_Localizar As Object = 0, Optional Ignorar_Foco As Boolean = False) Implements ITela_Edicao_Local.Setar_Foco
        If Ignorar_Foco Then Exit Sub

        ' The first available tab is selected before focusing, so Nome_Config is on the visible
        ' tab.
        Slider_Menu.Seleciona_Primeiro_Disponivel()
        UC_Geral.Nome_Config.Focus()
    End Sub
#Region "Botões"
    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' Leaves only after the user accepts discarding any unsaved changes.
        If Not DChecker.Confirma_Cancelar_Alteracoes(B_Gravar) Then Exit Sub

        ' Disabled before removal so no further input reaches the screen while the parent removes
        ' it.
        Me.IsEnabled = False
        _Tela_Pai.Remove_Tela()
    End Sub
#End Region

#End Region
#Region "Eventos dos Controles da tela"

    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        ' Cancels the close when the user declines to discard changes.
        e.Cancelar = Not DChecker.Confirma_Cancelar_Alteracoes(B_Gravar)
    End Sub

    Private Sub B_Apagar_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles B_Apagar.Click
        '-------------------------------------------------------------------------------------
        ' Protecao 
        '------------------------------------------------------------------------------------- 
        If Not Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Imprimir_Precos", Classe_Segurancas.Tipo_Funcao.Excluir, B_Apagar) Then
            Exit Sub
        End If

        ' The dialog is non-blocking and defaults to "Não". The deletion itself runs in the
        ' Dialogo_Concluido handler, after the permission check above has passed.
        Dim Dialogo As New Dialogo(Tela_Raiz, Tela_Em_Si, _
                                   "Apagar", _
                                   "Deseja apagar esse registro?", _
                                   New String() {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, _
                                   False, "Não", Tamanhos_Dialogo_Modal.PEQUENO)

        AddHandler Dialogo.Dialogo_Concluido, Sub(d, args)
                                                  Dim Msg_Log As String

                                                  ' Any button other than "Não" proceeds with the
                                                  ' deletion.
                                                  If d.Botao_Selecionado = "Não" Then
                                                      B_Apagar.Focus()
                                                      Exit Sub
                                                  End If

                                                  ' Ordem 0 means the record was never saved, so there
                                                  ' is nothing in the database to delete.
                                                  If Controlador.Linha.Ordem = 0 Then
                                                      Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Encontre um registro.",,,,,,, B_Apagar)

                                                      Exit Sub
                                                  End If

                                                  Try
                                                      '  *** NÃO ALTERE, não mexe em cadastro, não é um cadastro, é um relatório ***
                                                      'tenta excluir (Classe Salva Objetos)
                                                      Msg_Log = Controlador.Linha.Nome
                                                      ' ToList takes a snapshot before states change, so
                                                      ' the loop does not iterate the navigation
                                                      ' collection while Entity Framework modifies it.
                                                      Dim lista = Controlador.Linha.NView_Campos_Imprimir_Preco.ToList
                                                      For Each campos_imprimir In lista
                                                          ' The child rows and then the parent are marked
                                                          ' Deleted, and a single SaveChanges removes them
                                                          ' together.
                                                          Controlador.Contexto_Linha.Alterar_Situacao_Objeto(campos_imprimir, EntityState.Deleted)
                                                      Next
                                                      Controlador.Contexto_Linha.Alterar_Situacao_Objeto(Controlador.Linha, EntityState.Deleted)
                                                      Controlador.Contexto_Linha.SaveChanges()

                                                      ' The name was read before deletion for this
                                                      ' message. Grava_Log also records Linha.Ordem and,
                                                      ' since no detail is passed, Linha.Nome.
                                                      Grava_Log("Apagou registro: " & Msg_Log, Funcoes_Util_Dados.Tipo_Log.DELETE)

                                                      _DChecker.Start()

                                                      ' Leaves the screen on a fresh blank record after
                                                      ' the deletion.
                                                      B_Novo_Click()

                                                  Catch ex As Falha_Insercao
                                                      ' Each exception type sends focus to a different
                                                      ' button after the message closes; Falha_Exclusao
                                                      ' shows its Mensagem_Geral text.
                                                      Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,,,,,,, B_Voltar)
                                                  Catch ex As Falha_Exclusao
                                                      Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Mensagem_Geral,,,,,,, B_Apagar)
                                                  Catch ex As Exception
                                                      Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,,,,,,, B_Apagar)
                                                  End Try
                                              End Sub
    End Sub

    Private Sub B_Imprimir_Click() Handles B_Imprimir.Click
        Imprimir()
    End Sub

    ''' <summary>
    ''' The query runs on a thread pool thread so the UI stays responsive. Await resumes on the UI
    ''' thread, so Exibir runs there, and an exception from the task is rethrown at the Await and
    ''' caught below.
    ''' </summary>
    Private Async Sub Imprimir()
        Dim Msg_Log As String
        Dim QueryResult As List(Of Retorno_View_Tabelas_Preco_Produtos_Relatorio_Cyvovia)

        Try
            Await Task.Run(Sub()
                               QueryResult = Tela_Pai.Controlador.Gera_Query_Precos()
                           End Sub)

            Exibir(Tela_Raiz, Tela_Em_Si, "Arquivo", "Arquivo gerado.",,,,, Tamanhos_Dialogo_Modal.PEQUENO)

        Catch ex As Exception
            Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,,,,, Tamanhos_Dialogo_Modal.PEQUENO)
        End Try
    End Sub

    ''' <summary>
    ''' Selects which of the two scale export routines Gerar_Arquivo_Balanca calls.
    ''' </summary>
    Enum Tipo_Balanca
        Filizola_Urano
        Toledo
    End Enum

    Private Sub Gerar_Arquivo_Balanca(Tipo As Tipo_Balanca)
        ' Collects the selected rows that have a price table (Ordem_Tabela_Precos > 0), without
        ' removing duplicates. Exactly one is required: zero rows, two tables, or the same table
        ' selected twice (count 2) all show the message.
        Dim Lista_Ordens = (From L In Controlador.Lista_Tela_Selecionados Where L.Ordem_Tabela_Precos > 0 Select L.Ordem_Tabela_Precos).ToList

        If Lista_Ordens.Count <> 1 Then
            Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Somente uma tabela de preços deve ser adicionada para gerar o arquivo para balanças.",,,,, Tamanhos_Dialogo_Modal.PEQUENO,, B_Imprimir)

            Exit Sub
        End If


        Dim Msg_Log As String
        Dim Resposta As String

        Try
            If Tipo = Tipo_Balanca.Filizola_Urano Then
                ' The modal call blocks and returns the text of the clicked button. Only "Não"
                ' cancels, and "Sim" is the default.
                Resposta = Dialogo_Modal.Mostrar("Atenção", "Essa rotina irá gerar o arquivo C:\SHOP9\CADTXT.TXT com dados para as balanças Filizola e Urano. Deseja prosseguir?", Me, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Sim", Tamanhos_Dialogo_Modal.PEQUENO)

                If Resposta = "Não" Then
                    Exit Sub
                End If

                Tela_Pai.Controlador.Gera_Arquivo_Balanca_Filizola_Urano()

                Msg_Log = "Gerou arquivo de balança"

                Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Movimento, S9_Classe_Dados.Util.Log.Enum.Telas.Relatorio_Precos, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Nenhuma, Msg_Log)
            Else
                ' The second enum value follows the same confirm, generate and log steps with its
                ' own routine.
                Resposta = Dialogo_Modal.Mostrar("Geração de Arquivo", "Essa rotina irá gerar o arquivo C:\SHOP9\TXITENS.TXT com dados para as balanças Toledo. Deseja prosseguir?", Me, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Sim", Tamanhos_Dialogo_Modal.PEQUENO)

                If Resposta = "Não" Then
                    Exit Sub
                End If

                Tela_Pai.Controlador.Gera_Arquivo_Balanca_Toledo()

                Msg_Log = "Gerou arquivo de balança"

                Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Movimento, S9_Classe_Dados.Util.Log.Enum.Telas.Relatorio_Precos, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Nenhuma, Msg_Log)
            End If
        Catch ex As Exception
            Dim Msg_Erro = ex.Message

            ' Long error text is cut to 500 characters. For example, a 1200-character message
            ' shows its first 500 characters plus the note.
            If Len(Msg_Erro) > 500 Then Msg_Erro = Strings.Left(Msg_Erro, 500) & vbNewLine & vbNewLine & "Muitos erros para exibir."

            Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Os seguintes erros ocorreram ao gerar o arquivo:" & vbNewLine & vbNewLine & Msg_Erro,,,,, Tamanhos_Dialogo_Modal.PEQUENO)

            Exit Sub
        End Try

        ' Reached only when the user confirmed and generation raised no exception.
        Exibir(Tela_Raiz, Tela_Em_Si, "Arquivo", "Arquivo gerado.",,,,, Tamanhos_Dialogo_Modal.PEQUENO)
    End Sub

    ''' <summary>
    ''' The export starts on MouseDown rather than on a click event.
    ''' </summary>
    Private Sub B_Gerar_Balanca_Filizola_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles B_Gerar_Balanca_Filizola.MouseDown
        Gerar_Arquivo_Balanca(Tipo_Balanca.Filizola_Urano)
    End Sub

    Private Sub B_Gerar_Balanca_Toledo_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles B_Gerar_Balanca_Toledo.MouseDown
        Gerar_Arquivo_Balanca(Tipo_Balanca.Toledo)
    End Sub

    ''' <summary>
    ''' An empty Detalhe_String falls back to the record's Nome. Each entry carries the record's
    ''' Ordem, the current branch's Ordem and the low log level.
    ''' </summary>
    Public Sub Grava_Log(Descricao As String, Tipo As Funcoes_Util_Dados.Tipo_Log, Optional Detalhe_String As String = "")
        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Movimento, Tela_Enum, Tipo, Funcoes_Util_Dados.Nivel_Log.Baixo, Descricao, Controlador.Linha.Ordem, 0, If(Detalhe_String = "", Controlador.Linha.Nome, Detalhe_String), Ambiente.Filial_Atual.Instancia.Ordem, 0)
    End Sub

    Private Sub B_Ajuda_Arquivo_Balanca_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Arquivo_Balanca.MouseUp
        ' A Static local kept per instance. A new popup is created only when none exists or the
        ' previous one is closed, so repeated clicks while it is open do not stack popups.
        Static _helpPopup As Ajuda_Arquivo_Balanca
        '-------------------------------------------------------------------------------------
        '                        Processos-ajuda da tela e função
        '-------------------------------------------------------------------------------------
        If _helpPopup Is Nothing OrElse _helpPopup.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            _helpPopup = New Ajuda_Arquivo_Balanca

            _helpPopup.Mostrar(Me, B_Ajuda_Arquivo_Balanca)
        End If
    End Sub
#End Region

End Class
