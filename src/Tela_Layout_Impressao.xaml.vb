' Edits a print layout record: a grid of positioned items (text and database fields, images,
' borders, repeat and total lines), plus margins, sheet format and layout type, all held by a
' Classe_Layout_Impressao controller that loads, saves, deletes, imports and exports the record.
' Converte_Lista_Itens connects the two sides: it fills the grid from the controller's field and
' variable-line lists after a load or import, and writes the grid back into those lists before a
' save or export. The dirty checker _DC is restarted after a load, a save, a clear and a delete,
' so only later edits enable saving and bring up a discard prompt. Combo changes that would reset
' the grid ask for confirmation first, and the _Nao_Alterar flag silences those handlers while
' code sets the combos or the record itself. Line and column edits go through a LineEditScreen
' dialog, which leaves the chosen position and count in Controlador_Layout.Opcoes for the
' completion handlers to read.
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Seguranca
Imports S9_Utilitarios_Dados
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

''' <summary>
''' Hosted by a Tela_Busca_Simples parent through ITela_Edicao_Local (Configura, Editar, Novo,
''' Setar_Foco), and raises PropertyChanged for its layout-type and margin properties so that bound
''' controls follow them.
''' </summary>
Public Class PrintLayoutScreen
    Inherits UserControl
    Implements ITela_Edicao_Local
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Identifies this screen to the help opened on F1 and to Gravar_Log in Grava_Log.
    ''' </summary>
    Public Property Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.Layout_Configuravel

    ''' <summary>
    ''' Raised again from the controller's own Valida_Continuar by
    ''' _Controlador_Layout_Valida_Continuar. A listener may set Cancelar, and that value is passed
    ''' back to the controller.
    ''' </summary>
    Event Valida_Continuar(ByVal Tipo_Margem As Classe_Layout_Impressao.Tipo_Margem, ByVal Valor_Anterior As Integer, ByVal Valor_Novo As Integer, ByRef Cancelar As Boolean)
    ''' <summary>
    ''' Declared WithEvents, so when Configura assigns the parent's controller, the Handles
    ''' subscriptions below (PropertyChanged, Campo_Linha_PropertyChanged, Valida_Continuar) move to
    ''' the new object.
    ''' </summary>
    Private WithEvents _Controlador_Layout As Classe_Layout_Impressao
    Public ReadOnly Property Controlador_Layout As Classe_Layout_Impressao
        Get
            ' Created on first read if Configura has not yet supplied a controller, so code that
            ' runs before Configura still gets an object to work with.
            If _Controlador_Layout Is Nothing Then
                _Controlador_Layout = New Classe_Layout_Impressao
            End If
            Return _Controlador_Layout
        End Get
    End Property

    ''' <summary>
    ''' Watches Tela_em_Si for edits once Start is called. Its DirtyChanged event drives
    ''' Button_Gravar, and Confirma_Cancelar_Alteracoes asks the user before pending edits are
    ''' dropped.
    ''' </summary>
    Private WithEvents _DC As New S9_DirtyChecker.DirtyChecker
    Public ReadOnly Property DC() As S9_DirtyChecker.DirtyChecker
        Get
            Return _DC
        End Get
    End Property

    ''' <summary>
    ''' Set only by Configura. It is used to close this screen (Remove_Tela) and to show it
    ''' (Exibe_Tela_Edicao).
    ''' </summary>
    Private _Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Layout_Impressao, Layout_Impressao, Classe_Layout_Impressao, PrintLayoutScreen)
    Private ReadOnly Property Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Layout_Impressao, Layout_Impressao, Classe_Layout_Impressao, PrintLayoutScreen)
        Get
            Return _Tela_Pai
        End Get
    End Property

    ''' <summary>
    ''' Holds the most recent insert, duplicate or remove dialog. Its Concluiu and Fechou_Tela
    ''' handlers are attached right after it is shown.
    ''' </summary>
    Private _Tela_Altera_Linha As LineEditScreen
    ''' <summary>
    ''' While True, both combo SelectionChanged handlers return at once. It is set around code that
    ''' changes the combos or the record, so no confirmation, margin reset or grid clear is
    ''' triggered by those changes.
    ''' </summary>
    Private _Nao_Alterar As Boolean
    ''' <summary>
    ''' When True, Valida_Alteracao_Tipo_Layout and Valida_Alteracao_Formato skip their
    ''' confirmation. It is reset to False whenever either combo gets focus, so selections the user
    ''' makes afterwards are checked.
    ''' </summary>
    Public Property Nao_Validar As Boolean
    ''' <summary>
    ''' Set True only by Importar_Arquivo_Shop8 and cleared on new and delete. While it is True, a
    ''' format change rebuilds the fields through Alterar_Campos_Layout instead of asking to clear
    ''' the grid.
    ''' </summary>
    Private _Importado_S8 As Boolean
    ''' <summary>
    ''' Wait indicator shown during Editar and during line insertion, and hidden in their completion
    ''' callbacks.
    ''' </summary>
    Private _Espera_Circular_Editar As Espera_Circular
    Public Property UC_Impressao_Geral As LayoutPrintSettingsControl
    Public Property UC_Impressao_Layout As PrintLayoutView
    ''' <summary>
    ''' Guards Editar against re-entry. It goes back to False only in the callback that runs when
    ''' the wait indicator is hidden.
    ''' </summary>
    Public Property Carregando As Boolean

    Private _Tipo_Layout As Tipo_Tela
    ''' <summary>
    ''' Starts as Fixo, set in the constructor. Only this class and its subclasses can change it.
    ''' </summary>
    Public Property Tipo_Layout As Tipo_Tela
        Get
            Return _Tipo_Layout
        End Get
        Protected Set(value As Tipo_Tela)
            _Tipo_Layout = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Tipo_Layout"))
        End Set
    End Property

    ''' <summary>
    ''' Screen copies of the record's four margins, each setter raising PropertyChanged. They are
    ''' zeroed for Requisicao and Transportadora_Em_Massa layouts and on a format change; otherwise
    ''' they are refreshed from Controlador_Layout.Linha.
    ''' </summary>
    Private _Margem_Superior As Integer
    Public Property Margem_Superior As Integer
        Get
            Return _Margem_Superior
        End Get
        Set(value As Integer)
            _Margem_Superior = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Margem_Superior"))
        End Set
    End Property

    Private _Margem_Inferior As Integer
    Public Property Margem_Inferior As Integer
        Get
            Return _Margem_Inferior
        End Get
        Set(value As Integer)
            _Margem_Inferior = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Margem_Inferior"))
        End Set
    End Property

    Private _Margem_Esquerda As Integer
    Public Property Margem_Esquerda As Integer
        Get
            Return _Margem_Esquerda
        End Get
        Set(value As Integer)
            _Margem_Esquerda = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Margem_Esquerda"))
        End Set
    End Property

    Private _Margem_Direita As Integer
    Public Property Margem_Direita As Integer
        Get
            Return _Margem_Direita
        End Get
        Set(value As Integer)
            _Margem_Direita = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Margem_Direita"))
        End Set
    End Property

    ''' <summary>
    ''' Set True after either import succeeds, and back to False on new and delete.
    ''' </summary>
    Public Property Importou_Layout As Boolean = False

    Public Sub New()
        ' Esta chamada é exigida pelo designer.
        Call InitializeComponent()

        ' Going through the property raises PropertyChanged, so bindings see the initial Fixo
        ' value.
        Tipo_Layout = Tipo_Tela.Fixo

        ' Both side panels come from Slider_Menu and get this screen as Tela_Pai, so they exist
        ' before Loaded and before any handler below reads their controls.
        UC_Impressao_Geral = Slider_Menu.Retorna_UserControl(Of LayoutPrintSettingsControl)()
        UC_Impressao_Geral.Tela_Pai = Me

        UC_Impressao_Layout = Slider_Menu.Retorna_UserControl(Of PrintLayoutView)()
        UC_Impressao_Layout.Tela_Pai = Me
    End Sub


#Region "CORE"

    Private Sub Tela_Layout_Impressao_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        'Aqui deve ficar o que deve acontecer somente UMA vez sempre que essa tela for carregada.
        Static eFoi As Boolean = False

        'Aqui deve ficar o que deve acontecer TODAS VEZES que a tela for exibida.

        Controlador_Layout.Habilita_Edicao = True
        ' These flags are reset on every load. A record whose Formato_Folha is "T" and that is
        ' marked Padrao is shown with editing off.
        Controlador_Layout.Habilita_Duplicar = True

        If Controlador_Layout.Linha.Formato_Folha = "T" AndAlso Controlador_Layout.Linha.Padrao = True Then
            Controlador_Layout.Habilita_Edicao = False
        End If

        ' The local Static flag keeps its value between calls, so the dirty checker gets its
        ' container and first Start only on the first Loaded.
        If eFoi Then Exit Sub
        eFoi = True

        'Verificação de alterações a qualquer momento
        _DC.Container = Me.Tela_em_Si
        _DC.Start()

    End Sub

    ''' <summary>
    ''' Closing is cancelled when the user declines to discard pending edits.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        e.Cancelar = Not _DC.Confirma_Cancelar_Alteracoes(Me.Button_Buscar, , False)
    End Sub

    ''' <summary>
    ''' Each shortcut acts only when its button is enabled, so keys follow the same rules as clicks.
    ''' </summary>
    Private Sub Tela_Layout_Impressao_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.Key

            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

            Case Key.F2 ' Gravar
                If Button_Gravar.IsEnabled Then
                    ' Moving focus to the button first lets a TextBox bound with the default
                    ' LostFocus trigger push its value before the save runs.
                    Button_Gravar.Focus()
                    Button_Gravar.Gravar(False)
                End If

            Case Key.F5 'Novo
                If Button_Novo.IsEnabled Then
                    Button_Novo_Click()
                End If

            Case Key.F11 'Busca
                If Button_Buscar.IsEnabled Then
                    Button_Buscar_Click()
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Leaves the record and returns to the search: it asks before dropping edits, empties the grid
    ''' and controller, and then removes this screen from the parent.
    ''' </summary>
    Private Sub Button_Buscar_Click() Handles Button_Buscar.Click
        If Not _DC.Confirma_Cancelar_Alteracoes(Button_Gravar, , False) Then
            Exit Sub
        End If

        Grid_Layout.Lista_Itens.Clear()
        Controlador_Layout.Limpa_Dados(False)
        ' Clearing both selections to -1 makes the next selection of any item a real change, so
        ' the SelectionChanged logic runs again for the next record.
        UC_Impressao_Geral.ComboBox_Formato.SelectedIndex = -1 'Para formatar o layout corretamente.
        UC_Impressao_Geral.ComboBox_Orientacao.SelectedIndex = -1
        ' Restarting the checker makes the empty state the new baseline, so the clearing above
        ' does not count as an edit.
        _DC.Start()
        _Tela_Pai.Remove_Tela()

    End Sub

    ''' <summary>
    ''' Starts a blank record after confirming that pending edits may be discarded.
    ''' </summary>
    Private Sub Button_Novo_Click() Handles Button_Novo.Click
        If Not _DC.Confirma_Cancelar_Alteracoes(Button_Novo, , False) Then
            Exit Sub
        End If

        ' Both import flags are cleared so a later format change on the new record follows the
        ' normal confirmation path.
        _Importado_S8 = False
        Importou_Layout = False
        Grid_Layout.Lista_Itens.Clear()
        Controlador_Layout.Limpa_Dados(False)

        ' Selecting the first entry in each combo runs their SelectionChanged handlers whenever
        ' the index actually changes, which resets margins and field lists for the blank record.
        ComboBox_Formato_Layout.SelectedIndex = 0
        ComboBox_Tipo_Layout.SelectedIndex = 0
        UC_Impressao_Geral.ComboBox_Formato.SelectedIndex = 0
        _DC.Start()
    End Sub

    ''' <summary>
    ''' Deletes the current record after a permission check and a Yes/No confirmation.
    ''' </summary>
    Private Sub Button_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles Button_Apagar.Click
        ' Asks the security module whether the current user has the Apagar right on
        ' "Layout_Configuravel"; when denied, nothing happens here.
        If Not Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Layout_Configuravel", Classe_Segurancas.Tipo_Funcao.Apagar, Button_Apagar, "", True) Then Exit Sub

        ' The dialog is asynchronous. Its result arrives in Dialogo_Concluido, and "Não" is the
        ' focused default.
        Dim Dialogo As New S9_Funcoes.Dialogo(Me.Tela_Raiz, Me.Tela_em_Si, "Apagar", "Deseja apagar esse registro?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não")
        AddHandler Dialogo.Dialogo_Concluido,
            Sub(d, args)
                If d.Botao_Selecionado = "Não" Then
                    Button_Apagar.Focus()
                    Exit Sub
                Else
                    Dim Linha As String
                    Try
                        ' The "Ordem - Nome" text is built before Apagar_Linha, so both logs below
                        ' still describe the deleted record.
                        Linha = CStr(Controlador_Layout.Linha.Ordem) & " - " & Controlador_Layout.Linha.Nome
                        Controlador_Layout.Apagar_Linha()

                        ' Written to two logs: the screen log through Grava_Log, and the module
                        ' log under Cadastros / Layout_Configuravel / Apagar.
                        Grava_Log("Apagou registro: " & Linha, Funcoes_Util_Dados.Tipo_Log.Apagar)
                        S9_Classe_Dados.Util.Log.Log.Escrever(
                                   S9_Classe_Dados.Util.Log.Enum.Modulo.Cadastros,
                                   S9_Classe_Dados.Util.Log.Enum.Telas.Layout_Configuravel,
                                   S9_Classe_Dados.Util.Log.Enum.Acao_BASICO.Apagar,
                                   Linha)
                        ' The checker is restarted before Button_Novo_Click, so its discard prompt
                        ' finds no pending edits and the blank record opens without a question.
                        _Importado_S8 = False
                        Importou_Layout = False
                        _DC.Start()
                        Button_Novo_Click()
                    Catch ex As JaltaRio_Classe_Dados.Excecoes.Falha_Insercao
                        Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", ex.Message, Botao_Focado:=Button_Buscar)
                    Catch ex As JaltaRio_Classe_Dados.Excecoes.Falha_Exclusao
                        Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", ex.Mensagem_Geral, Botao_Focado:=Button_Apagar)
                    Catch ex As Exception
                        Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", ex.Message, Botao_Focado:=Button_Apagar)
                    End Try
                End If
            End Sub
    End Sub

    ''' <summary>
    ''' Runs before the button saves. Setting e.Ocorreu_Erro to True reports to the button that the
    ''' save did not happen.
    ''' </summary>
    Private Sub Button_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles Button_Gravar.Valida_Gravacao
        ' A layout not yet saved asks the right to include, a stored one the right to change.
        If Not Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Layout_Configuravel",
                                                     If(Controlador_Layout.Linha.Ordem = 0, Classe_Segurancas.Tipo_Funcao.Inserir, Classe_Segurancas.Tipo_Funcao.Alterar),
                                                     Button_Gravar, "", True) Then
            e.Ocorreu_Erro = True
            Exit Sub
        End If

        Try
            ' The grid is written into the controller's lists first, so the fields and lines on screen are saved.
            Converte_Lista_Itens(True)
            ' Gravar_Linha may throw validation exceptions. These are handled below by marking the
            ' offending control and focusing it.
            Controlador_Layout.Gravar_Linha()

            Grava_Log("Gravou registro: " & CStr(Controlador_Layout.Linha.Ordem) & " - " & Controlador_Layout.Linha.Nome, Funcoes_Util_Dados.Tipo_Log.Gravou)
            ' After a successful save, the saved state becomes the checker's baseline, which
            ' disables Button_Gravar again through DirtyChanged.
            _DC.Start()
        Catch P As Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True
            Dim Objeto As Control = Button_Gravar
            ' Only "Nome" and "Tipo de Layout" get a specific target control. For any other field,
            ' focus returns to Button_Gravar. The name box sits in the general panel, so that
            ' panel is brought into view.
            Select Case P.Nome_Campo
                Case "Nome"
                    UC_Impressao_Geral.TextBox_Nome.Mensagem_Erro = P.Message
                    Objeto = UC_Impressao_Geral.TextBox_Nome
                    Slider_Menu.Seleciona_UserControl(Of UserControl)(UC_Impressao_Geral, Objeto)
                Case "Tipo de Layout"
                    ComboBox_Tipo_Layout.Mensagem_Erro = P.Message
                    Objeto = ComboBox_Tipo_Layout
            End Select
            ' The dialog gets the chosen control as the one to focus once it closes.
            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", P.Message, , , False, , Tamanhos_Dialogo_Modal.Medio, , Objeto)
        Catch Incorreto As Campo_Incorreto
            e.Ocorreu_Erro = True
            Dim Objeto As Control = Button_Gravar
            If Incorreto.Nome_Campo = "Nome" Then
                UC_Impressao_Geral.TextBox_Nome.Mensagem_Erro = Incorreto.Message
                Objeto = UC_Impressao_Geral.TextBox_Nome
                Slider_Menu.Seleciona_UserControl(Of UserControl)(UC_Impressao_Geral, Objeto)
            End If
            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", Incorreto.Message, , , False, , Tamanhos_Dialogo_Modal.Medio, , Objeto)
        Catch ex As Exception
            e.Ocorreu_Erro = True
            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", ex.Message, Botao_Focado:=Button_Gravar)
        End Try
    End Sub


#End Region
#Region "EDIÇÃO"

    ''' <summary>
    ''' Inserts blank lines into the grid at a position and count chosen in a LineEditScreen, with a
    ''' wait indicator shown while the dialog is open.
    ''' </summary>
    Private Sub Button_Insere_Linha_Click(sender As Object, e As RoutedEventArgs) Handles Button_Insere_Linha.Click
        _Espera_Circular_Editar = New Espera_Circular

        Exibir_Tela(_Espera_Circular_Editar, Tela_Raiz, Tela_em_Si, True, 200, 0, True)

        ' The shared options are zeroed before each dialog, so a value left by an earlier dialog
        ' is never read as this one's answer.
        Controlador_Layout.Opcoes.Linha_Alteracao = 0
        Controlador_Layout.Opcoes.Qtde_Linhas_Alteracao = 0

        _Tela_Altera_Linha = New LineEditScreen(Controlador_Layout, "Inserir Linha")
        _Tela_Altera_Linha.Tela_Pai = Me
        ' Mostra_Qtde lets the dialog ask how many lines to insert. The duplicate and remove
        ' dialogs leave it at its default.
        _Tela_Altera_Linha.Mostra_Qtde = True
        Exibir_Tela(_Tela_Altera_Linha, Tela_Raiz, Tela_em_Si, True, 300, 0, True)

        ' The handlers are attached after the dialog is shown. They run later, when the user
        ' confirms (Concluiu with the before/after choice) or closes it (Fechou_Tela).
        AddHandler _Tela_Altera_Linha.Concluiu,
            Sub(Antes As Boolean)
                _DC.Forcar_Carregar(False)
                Dim vLinha As Integer = Controlador_Layout.Opcoes.Linha_Alteracao
                Dim vQtde_Linhas As Integer = Controlador_Layout.Opcoes.Qtde_Linhas_Alteracao
                Grid_Layout.Inserir_Linha(CInt(IIf(Antes, vLinha - 1, vLinha)), vQtde_Linhas)

                ' Hiding the indicator refocuses the insert button when its animation ends. The
                ' field is cleared here, but not in the Fechou_Tela path.
                Ocultar_Tela(_Espera_Circular_Editar, 200, 0, True, Sub() Button_Insere_Linha.Focus(), False)
                _Espera_Circular_Editar = Nothing

            End Sub

        AddHandler _Tela_Altera_Linha.Fechou_Tela,
            Sub()
                Ocultar_Tela(_Espera_Circular_Editar, 200, 0, True, Sub() Button_Insere_Linha.Focus(), False)
            End Sub


    End Sub

    ''' <summary>
    ''' Duplicates grid lines. Linha_Alteracao left at 0 means the user chose no line, which only
    ''' shows a warning.
    ''' </summary>
    Private Sub Button_Duplica_Linha_Click(sender As Object, e As RoutedEventArgs) Handles Button_Duplica_Linha.Click
        Controlador_Layout.Opcoes.Linha_Alteracao = 0
        Controlador_Layout.Opcoes.Qtde_Linhas_Alteracao = 0

        _Tela_Altera_Linha = New LineEditScreen(Controlador_Layout, "Duplicar Linha")
        _Tela_Altera_Linha.Tela_Pai = Me
        Exibir_Tela(_Tela_Altera_Linha, Tela_Raiz, Tela_em_Si, True, 300, 0, True)
        AddHandler _Tela_Altera_Linha.Concluiu,
            Sub(Antes As Boolean)
                If Controlador_Layout.Opcoes.Linha_Alteracao = 0 Then
                    Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "Informe a linha a ser duplicada.", Botao_Focado:=Button_Duplica_Linha)
                    Exit Sub
                End If

                _DC.Forcar_Carregar(False)
                ' The chosen line and count go straight to Duplicar_Linha. The count is not
                ' checked here.
                Grid_Layout.Duplicar_Linha(Controlador_Layout.Opcoes.Linha_Alteracao, Controlador_Layout.Opcoes.Qtde_Linhas_Alteracao)
                Button_Duplica_Linha.Focus()
            End Sub

        AddHandler _Tela_Altera_Linha.Fechou_Tela,
            Sub()
                Button_Duplica_Linha.Focus()
            End Sub

    End Sub

    Private Sub Button_Remove_Linha_Click(sender As Object, e As RoutedEventArgs) Handles Button_Remove_Linha.Click
        Controlador_Layout.Opcoes.Linha_Alteracao = 0
        Controlador_Layout.Opcoes.Qtde_Linhas_Alteracao = 0
        _Tela_Altera_Linha = New LineEditScreen(Controlador_Layout, "Remover Linha")
        _Tela_Altera_Linha.Tela_Pai = Me
        Exibir_Tela(_Tela_Altera_Linha, Tela_Raiz, Tela_em_Si, True, 300, 0, True)
        AddHandler _Tela_Altera_Linha.Concluiu,
            Sub(Antes As Boolean)
                If Controlador_Layout.Opcoes.Linha_Alteracao = 0 Then
                    Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "Informe a linha a ser removida.", Botao_Focado:=Button_Remove_Linha)
                    Exit Sub
                End If

                _DC.Forcar_Carregar(False)
                Dim vQtde_Linhas As Integer = Controlador_Layout.Opcoes.Qtde_Linhas_Alteracao
                ' A count of zero or less is treated as one line.
                If vQtde_Linhas <= 0 Then
                    vQtde_Linhas = 1
                End If
                For i = 1 To vQtde_Linhas
                    Grid_Layout.Excluir_Linha(Controlador_Layout.Opcoes.Linha_Alteracao)
                Next
                Button_Remove_Linha.Focus()
            End Sub
        AddHandler _Tela_Altera_Linha.Fechou_Tela,
            Sub()
                Button_Remove_Linha.Focus()
            End Sub
    End Sub


    ''' <summary>
    ''' Inserts columns. The column number and count arrive in the same Opcoes fields used for
    ''' lines.
    ''' </summary>
    Private Sub Button_Insere_Coluna_Click(sender As Object, e As RoutedEventArgs) Handles Button_Insere_Coluna.Click
        _Tela_Altera_Linha = New LineEditScreen(Controlador_Layout, "Inserir Coluna")
        _Tela_Altera_Linha.Tela_Pai = Me
        _Tela_Altera_Linha.Mostra_Qtde = True
        Controlador_Layout.Opcoes.Linha_Alteracao = 0
        Controlador_Layout.Opcoes.Qtde_Linhas_Alteracao = 0

        Exibir_Tela(_Tela_Altera_Linha, Tela_Raiz, Tela_em_Si, True, 300, 0, True)

        AddHandler _Tela_Altera_Linha.Concluiu,
            Sub(Antes As Boolean)
                _DC.Forcar_Carregar(False)
                Dim vColuna As Integer = Controlador_Layout.Opcoes.Linha_Alteracao
                Dim vQtde_Colunas As Integer = Controlador_Layout.Opcoes.Qtde_Linhas_Alteracao
                ' Column positions work the other way from lines: with column 3 chosen, Antes True
                ' passes 3 and Antes False passes 4.
                Grid_Layout.Inserir_Coluna(CInt(IIf(Antes, vColuna, vColuna + 1)), vQtde_Colunas)
                Button_Insere_Coluna.Focus()
            End Sub
        AddHandler _Tela_Altera_Linha.Fechou_Tela,
            Sub()
                Button_Insere_Coluna.Focus()
            End Sub

    End Sub


    ''' <summary>
    ''' Removes exactly one column. A column number of 0 shows a warning instead.
    ''' </summary>
    Private Sub Button_Remove_Coluna_Click(sender As Object, e As RoutedEventArgs) Handles Button_Remove_Coluna.Click
        _Tela_Altera_Linha = New LineEditScreen(Controlador_Layout, "Remover Coluna")
        _Tela_Altera_Linha.Tela_Pai = Me
        Controlador_Layout.Opcoes.Linha_Alteracao = 0
        Controlador_Layout.Opcoes.Qtde_Linhas_Alteracao = 0

        Exibir_Tela(_Tela_Altera_Linha, Tela_Raiz, Tela_em_Si, True, 300, 0, True)

        AddHandler _Tela_Altera_Linha.Concluiu,
            Sub(Antes As Boolean)
                _DC.Forcar_Carregar(False)
                If Controlador_Layout.Opcoes.Linha_Alteracao = 0 Then
                    Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "Informe a Coluna a ser removida.", Botao_Focado:=Button_Remove_Coluna)
                    Exit Sub
                End If
                Grid_Layout.Excluir_Coluna(Controlador_Layout.Opcoes.Linha_Alteracao)
                Button_Remove_Coluna.Focus()
            End Sub

        AddHandler _Tela_Altera_Linha.Fechou_Tela,
            Sub()
                Button_Remove_Coluna.Focus()
            End Sub
    End Sub

    ''' <summary>
    ''' Removes the selected grid item, or asks the user to select one first.
    ''' </summary>
    Private Sub Button_Apaga_Campo_Click(sender As Object, e As RoutedEventArgs) Handles Button_Apaga_Campo.Click
        If Grid_Layout.SelectedItem Is Nothing Then
            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "Selecione um campo para remover.", , , False, , Tamanhos_Dialogo_Modal.Medio, , Button_Apaga_Campo)
            Exit Sub
        Else
            Grid_Layout.Remove_Item_Selecionado()
        End If
    End Sub

    ''' <summary>
    ''' Dispatches the options menu by the key returned by Retorna_Menu_Clicado: import, export or
    ''' the second import format.
    ''' </summary>
    Private Sub Menu_Opcoes_Click(sender As Object, e As RoutedEventArgs)

        Select Case S9_Funcoes.Funcoes.Menus.Retorna_Menu_Clicado(CType(e.OriginalSource, JaltaRioMenuItem))
            Case "MENU_IMPORTAR"
                Try
                    ' When the grid holds items, the user confirms first. On "Sim", the grid and
                    ' the controller's record are cleared, so the import starts from an empty
                    ' layout.
                    If Grid_Layout.Lista_Itens.Count > 0 Then
                        Dim Dialogo As New S9_Funcoes.Dialogo(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", "Existem alterações não gravadas." & vbCrLf & "Deseja Continuar?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não")
                        AddHandler Dialogo.Dialogo_Concluido,
                            Sub(D, ev)
                                If D.Botao_Selecionado = "Sim" Then
                                    Grid_Layout.Lista_Itens.Clear()
                                    _Controlador_Layout.Nova_Linha()
                                    Importar_Arquivo()
                                End If
                            End Sub
                    Else
                        Importar_Arquivo()

                    End If

                Catch ex As Exception
                    Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", ex.Message, Botao_Focado:=Menu_Importar)
                End Try
            Case "MENU_EXPORTAR"
                Dim Filtro As String = ""
                Try
                    ' Export first checks the required fields. On failure, the switch below maps
                    ' the field name to its control and panel, marks the error, and Exit Select
                    ' ends the export without saving a file.
                    Controlador_Layout.Valida_Campos_Obrigatorios()
                Catch P As Campo_Obrigatorio_Branco
                    Dim Objeto As Control = Button_Gravar
                    Dim UC_Objeto As UserControl = UC_Impressao_Geral

                    ' The names are the ones Valida_Campos_Obrigatorios reports. "Layout" points
                    ' at the field-list combo in the layout panel and sets no error text. Names
                    ' not listed fall back to Button_Gravar in the general panel.
                    Select Case P.Nome_Campo
                        Case "Nome"
                            UC_Impressao_Geral.TextBox_Nome.Mensagem_Erro = P.Message
                            Objeto = UC_Impressao_Geral.TextBox_Nome
                            UC_Objeto = UC_Impressao_Geral
                        Case "Tipo de Layout"
                            ComboBox_Tipo_Layout.Mensagem_Erro = P.Message
                            Objeto = ComboBox_Tipo_Layout
                            UC_Objeto = UC_Impressao_Geral
                        Case "Orientação"
                            UC_Impressao_Geral.ComboBox_Orientacao.Mensagem_Erro = P.Message
                            Objeto = UC_Impressao_Geral.ComboBox_Orientacao
                            UC_Objeto = UC_Impressao_Geral
                        Case "Margem Superior"
                            UC_Impressao_Geral.TextBox_Margem_Superior.Mensagem_Erro = P.Message
                            Objeto = UC_Impressao_Geral.TextBox_Margem_Superior
                            UC_Objeto = UC_Impressao_Geral
                        Case "Margem Inferior"
                            UC_Impressao_Geral.TextBox_Margem_Inferior.Mensagem_Erro = P.Message
                            Objeto = UC_Impressao_Geral.TextBox_Margem_Inferior
                            UC_Objeto = UC_Impressao_Geral
                        Case "Margem Esquerda"
                            UC_Impressao_Geral.TextBox_Margem_Esquerda.Mensagem_Erro = P.Message
                            Objeto = UC_Impressao_Geral.TextBox_Margem_Esquerda
                            UC_Objeto = UC_Impressao_Geral
                        Case "Margem Direita"
                            UC_Impressao_Geral.TextBox_Margem_Direita.Mensagem_Erro = P.Message
                            Objeto = UC_Impressao_Geral.TextBox_Margem_Direita
                            UC_Objeto = UC_Impressao_Geral
                        Case "Layout"
                            Objeto = UC_Impressao_Layout.ComboBox_Campos
                            UC_Objeto = UC_Impressao_Layout
                        Case "Colunas"
                            UC_Impressao_Geral.TextBox_Colunas.Mensagem_Erro = P.Message
                            Objeto = UC_Impressao_Geral.TextBox_Colunas
                            UC_Objeto = UC_Impressao_Geral
                    End Select
                    Slider_Menu.Seleciona_UserControl(Of UserControl)(UC_Objeto, Objeto)

                    Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", P.Message, , , False, , Tamanhos_Dialogo_Modal.Medio, , Objeto)
                    Exit Select
                Catch Incorreto As Campo_Incorreto
                    Dim Objeto As Control = Button_Gravar
                    Dim UC_Objeto As UserControl = UC_Impressao_Geral

                    Select Case Incorreto.Nome_Campo
                        Case "Nome"
                            Objeto = UC_Impressao_Geral.TextBox_Nome
                            UC_Impressao_Geral.TextBox_Nome.Mensagem_Erro = Incorreto.Message
                            UC_Objeto = UC_Impressao_Geral
                    End Select
                    Slider_Menu.Seleciona_UserControl(Of UserControl)(UC_Objeto, Objeto)

                    Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", Incorreto.Message, , , False, , Tamanhos_Dialogo_Modal.Medio, , Objeto)
                    Exit Select
                End Try

                ' The save dialog filter follows the record's layout type, one file extension per
                ' type. A type matching no case leaves Filtro as it was initialized.
                Select Case Controlador_Layout.Linha.Tipo_Layout
                    Case Ex_Enumeradores.Ler_Codigo(Enumerador.Layout_Configuravel.Enum_Tipos_Layout.Layout)
                        Filtro = "Arquivo de Layout (*.LT9)|*.LT9"
                    Case Ex_Enumeradores.Ler_Codigo(Enumerador.Layout_Configuravel.Enum_Tipos_Layout.Transportadora)
                        Filtro = "Arquivo de Layout (*.TO9)|*.TO9"
                    Case Ex_Enumeradores.Ler_Codigo(Enumerador.Layout_Configuravel.Enum_Tipos_Layout.Recibo)
                        Filtro = "Arquivo de Layout (*.RB9)|*.RB9"
                    Case Ex_Enumeradores.Ler_Codigo(Enumerador.Layout_Configuravel.Enum_Tipos_Layout.Etiquetas)
                        Filtro = "Arquivo de Layout (*.CC9)|*.CC9"
                    Case Ex_Enumeradores.Ler_Codigo(Enumerador.Layout_Configuravel.Enum_Tipos_Layout.Requisicao)
                        Filtro = "Arquivo de Layout (*.EP9)|*.EP9"
                    Case Ex_Enumeradores.Ler_Codigo(Enumerador.Layout_Configuravel.Enum_Tipos_Layout.Transportadora_Em_Massa)
                        Filtro = "Arquivo de Layout (*.EM9)|*.EM9"
                End Select

                ' The WinForms save dialog is used from WPF. Only a result other than Cancel with
                ' a non-empty file name goes on to the export.
                Dim Salvar As New System.Windows.Forms.SaveFileDialog()

                Salvar.Filter = Filtro

                With Salvar
                    If .ShowDialog <> System.Windows.Forms.DialogResult.Cancel Then
                        If .FileName.Length = 0 Then Exit Sub
                        Try
                            ' The grid is written into the controller's lists first, so the file
                            ' holds what is on screen rather than the last loaded state.
                            Converte_Lista_Itens(True)
                            Controlador_Layout.Exportar_Arquivo(Salvar.FileName)
                            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "Arquivo gerado em " & .FileName)
                        Catch ex As Exception
                            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Erro", ex.Message)
                        End Try
                    End If
                End With

            ' Like MENU_IMPORTAR, except that on this path the controller's Dpi is set from this
            ' control's vertical pixels per inch before Importa_Arquivo_Shop8 runs.
            Case "MENU_IMPORTAR_SHOP8"
                If Grid_Layout.Lista_Itens.Count > 0 Then
                    Dim Dialogo As New S9_Funcoes.Dialogo(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", "Existem alterações não gravadas." & vbCrLf & "Deseja Continuar?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"})
                    AddHandler Dialogo.Dialogo_Concluido,
                        Sub(D, ev)
                            If D.Botao_Selecionado = "Sim" Then
                                Controlador_Layout.Dpi = VisualTreeHelper.GetDpi(Me).PixelsPerInchY
                                Grid_Layout.Lista_Itens.Clear()
                                _Controlador_Layout.Nova_Linha()
                                Importar_Arquivo_Shop8()
                            End If
                        End Sub
                Else
                    Controlador_Layout.Dpi = VisualTreeHelper.GetDpi(Me).PixelsPerInchY
                    Importar_Arquivo_Shop8()
                End If
        End Select
    End Sub


    ''' <summary>
    ''' Save is enabled only while there are pending edits and the controller permits changes. When
    ''' Permite_Alteracao is False, the button stays disabled even when the screen is dirty.
    ''' </summary>
    Private Sub _DC_DirtyChanged(sender As DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DC.DirtyChanged
        Button_Gravar.IsEnabled = If(Controlador_Layout.Permite_Alteracao, e.Dirty, False)
    End Sub


    ''' <summary>
    ''' Zooms the grid by one step, independently of the zoom slider handled further down.
    ''' </summary>
    Private Sub Button_Aproximar_Click(sender As Object, e As RoutedEventArgs) Handles Button_Aproximar.Click
        Controle_Zoom.Aproximar_Item(Grid_Layout, 0)
    End Sub

#End Region
#Region "Combos"

    ''' <summary>
    ''' Focusing the combo means the user is about to choose, so later changes of layout type are
    ''' confirmed again.
    ''' </summary>
    Private Sub ComboBox_Tipo_Layout_GotFocus(sender As Object, e As RoutedEventArgs) Handles ComboBox_Tipo_Layout.GotFocus
        Nao_Validar = False
    End Sub

    ''' <summary>
    ''' Reacts to a new layout type by setting margins and field visibility, and, when the grid
    ''' already has items, asking before it is cleared.
    ''' </summary>
    Private Sub ComboBox_Tipo_Layout_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBox_Tipo_Layout.SelectionChanged
        If _Nao_Alterar Then Exit Sub

        ' This notification is sent before the null check, so bindings on Valida_Combo_Tipo
        ' refresh even when the selection was cleared to none.
        Controlador_Layout.Envia_Propriedade_Alterada("Valor_Combo_Tipo")

        If ComboBox_Tipo_Layout.SelectedItem Is Nothing Then Exit Sub

        ' Requisicao and Transportadora_Em_Massa layouts show all margins as 0. Other types copy
        ' the record's margins, converted to Integer.
        If {Ex_Enumeradores.Ler_Codigo(Enumerador.Layout_Configuravel.Enum_Tipos_Layout.Requisicao),
            Ex_Enumeradores.Ler_Codigo(Enumerador.Layout_Configuravel.Enum_Tipos_Layout.Transportadora_Em_Massa)}.Contains(CType(ComboBox_Tipo_Layout.SelectedItem, Enum_Combo).Codigo) Then
            Margem_Superior = 0
            Margem_Inferior = 0
            Margem_Esquerda = 0
            Margem_Direita = 0
        Else
            Margem_Superior = CInt(Controlador_Layout.Linha.Margem_Superior)
            Margem_Inferior = CInt(Controlador_Layout.Linha.Margem_Inferior)
            Margem_Esquerda = CInt(Controlador_Layout.Linha.Margem_Esquerda)
            Margem_Direita = CInt(Controlador_Layout.Linha.Margem_Direita)
        End If

        ' With items on the grid and a real previous selection, the change needs confirmation.
        ' Valida_Alteracao_Tipo_Layout then does the reset, or restores the old item.
        If Grid_Layout.Lista_Itens.Count > 0 AndAlso e.RemovedItems.Count > 0 Then
            Valida_Alteracao_Tipo_Layout(e.RemovedItems(0))
        Else
            If ComboBox_Tipo_Layout.SelectedItem IsNot Nothing Then
                Controlador_Layout.Verifica_Visibilidade_Campos(CStr(ComboBox_Tipo_Layout.SelectedItem.Codigo))
            End If

            ' If either the type or the field-list combo is empty, the selected field list is
            ' dropped and the formats refreshed. The method then returns before the two final
            ' notifications, after putting ComboBox_Formato on its first entry if it had none.
            If ComboBox_Tipo_Layout.SelectedItem Is Nothing Or UC_Impressao_Layout.ComboBox_Campos.SelectedItem Is Nothing Then
                Controlador_Layout.Opcoes.Lista_Campos_Selecionada = Nothing
                Controlador_Layout.Envia_Propriedade_Alterada("Lista_Formatos_Folha")
                If UC_Impressao_Geral.ComboBox_Formato.SelectedIndex <> -1 Then
                    Exit Sub
                Else
                    UC_Impressao_Geral.ComboBox_Formato.SelectedIndex = 0
                    Exit Sub
                End If
            Else
                Controlador_Layout.Altera_Lista_Selecionada(CStr(ComboBox_Tipo_Layout.SelectedItem.Codigo), UC_Impressao_Layout.ComboBox_Campos.SelectedItem.ToString)
            End If
        End If
        ' Both notifications are reached only after a confirmation was requested or a field list
        ' was selected, so format list and label-size visibility follow the new type.
        Controlador_Layout.Envia_Propriedade_Alterada("Lista_Formatos_Folha")
        Controlador_Layout.Envia_Propriedade_Alterada("Exibir_Tamanho_Etiqueta")
    End Sub

    ''' <summary>
    ''' The slider value becomes the zoom control's scale directly.
    ''' </summary>
    Private Sub Slider_Zoom_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles Slider_Zoom.ValueChanged
        Controle_Zoom.Escala_Zoom = Slider_Zoom.Value
    End Sub


    ''' <summary>
    ''' Same reset as the type combo: a focused format combo gets its changes confirmed again.
    ''' </summary>
    Private Sub ComboBox_Formato_Layout_GotFocus(sender As Object, e As RoutedEventArgs) Handles ComboBox_Formato_Layout.GotFocus
        Nao_Validar = False
    End Sub


    ''' <summary>
    ''' Reacts to a new layout format: margins go to zero, the panel switches to system fields, and
    ''' the grid is rebuilt or, after a confirmation, cleared.
    ''' </summary>
    Private Sub ComboBox_Formato_Layout_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBox_Formato_Layout.SelectionChanged
        If _Nao_Alterar Then Exit Sub
        If ComboBox_Formato_Layout.SelectedItem Is Nothing Then Exit Sub

        Margem_Superior = 0
        Margem_Inferior = 0
        Margem_Esquerda = 0
        Margem_Direita = 0
        UC_Impressao_Layout.Radio_Campos_Sistema.IsChecked = True
        ' An imported layout, or one of type Layout, keeps its fields: the controller adapts them
        ' with Alterar_Campos_Layout and the grid is reloaded from the controller.
        If _Importado_S8 Or
            Controlador_Layout.Linha.Tipo_Layout = Ex_Enumeradores.Ler_Codigo(Enumerador.Layout_Configuravel.Enum_Tipos_Layout.Layout) Then
            If Grid_Layout.Lista_Itens.Count > 0 AndAlso e.RemovedItems.Count > 0 Then
                Controlador_Layout.Alterar_Campos_Layout()
                Converte_Lista_Itens(False)
            End If
        Else
            If Grid_Layout.Lista_Itens.Count > 0 AndAlso e.RemovedItems.Count > 0 Then
                ' Other types ask whether the grid may be reset, and then put the type combo back
                ' on its first entry.
                Valida_Alteracao_Formato(e.RemovedItems(0))
            End If
            ComboBox_Tipo_Layout.SelectedIndex = 0
        End If

        ' Runs for both paths, after the grid decision, so the controller applies the new format
        ' to the current record.
        Controlador_Layout.Atualizar_Formato_Layout()
        Controlador_Layout.Envia_Propriedade_Alterada("Exibir_Tamanho_Etiqueta")

    End Sub

#End Region
#Region "Edição"

    ''' <summary>
    ''' Called by the parent. A null parent leaves the screen as it was.
    ''' </summary>
    Public Sub Configura(ByVal Tela_Pai As Tela_Busca_Simples) Implements ITela_Edicao_Local.Configura
        If Tela_Pai Is Nothing Then Exit Sub

        _Tela_Pai = Tela_Pai

        ' Replacing the WithEvents field moves this screen's event handlers from any controller
        ' made earlier by the property getter to the parent's controller.
        _Controlador_Layout = _Tela_Pai.Controlador

        ' The controller becomes the binding source, so the XAML bindings read and write its
        ' record.
        Me.DataContext = Controlador_Layout
    End Sub
    ''' <summary>
    ''' Loads the record whose Ordem is Valor_Localizar and shows it. Only Valor_Localizar is used
    ''' in this body.
    ''' </summary>
    Public Sub Editar(ByVal Valor_Localizar As Object, Optional ByVal Volta_Primeira_Aba As Boolean = True,
                                           Optional ByVal Procura_Codigo As Object = 0, Optional Usar_Ordem As Boolean = False) Implements ITela_Edicao_Local.Editar
        Dim Tela_Carregada As Boolean

        ' A second call while a load is still finishing is ignored. Carregando is cleared only
        ' when the wait indicator's hide callback runs.
        If Carregando Then Exit Sub

        If Not _DC.Confirma_Cancelar_Alteracoes(Button_Novo, , False) Then
            Exit Sub
        End If

        Carregando = True

        _Espera_Circular_Editar = New Espera_Circular
        Exibir_Tela(_Espera_Circular_Editar, Tela_Raiz, Tela_em_Si, True, 200, 0, True)

        Try
            ' The checker is paused while the record and grid are replaced, and the Start in the
            ' hide callback makes the loaded state its baseline.
            _DC.Pausado = True
            ' The kind and format of the layout read are shown without the checks of a change the user makes.
            _Nao_Alterar = True

            ' Valor_Localizar must convert to Integer. Any exception from the search or the
            ' visibility update counts as a missing record.
            _Controlador_Layout.Pesquisa_Layout(CInt(Valor_Localizar))
            Controlador_Layout.Verifica_Visibilidade_Campos(Controlador_Layout.Linha.Tipo_Layout)
        Catch ex As Exception
            ' Despite its name, Tela_Carregada becomes True only when the search failed. Below, it
            ' selects the "not found" path.
            Tela_Carregada = True
        End Try
        ' Reset after both success and failure, so the combo handlers respond to the user again.
        _Nao_Alterar = False

        If Not Tela_Carregada Then
            ' The edit screen is asked to show itself only when this control is not yet in the
            ' visual tree.
            If IsNothing(Me.Parent) Then
                _Tela_Pai.Exibe_Tela_Edicao()
            End If

            ' Fills the grid from the fields just loaded into the controller.
            Converte_Lista_Itens(False)

            Dim Linha As String = CStr(Controlador_Layout.Linha.Ordem) & " - " & Controlador_Layout.Linha.Nome
            Grava_Log("Abriu registro: " & Linha, Funcoes_Util_Dados.Tipo_Log.Abrir)

        End If

        If _Espera_Circular_Editar IsNot Nothing Then
            ' Everything in this callback runs after the indicator is hidden: on failure it opens
            ' a blank record and reports "Registro não encontrado."; on success it focuses the
            ' name box. In both cases it clears Carregando and restarts the checker.
            Ocultar_Tela(_Espera_Circular_Editar, 200, 0, True, Sub()
                                                                    If Tela_Carregada Then
                                                                        Novo()
                                                                        Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "Registro não encontrado.")

                                                                    Else
                                                                        Slider_Menu.Seleciona_UserControl(Of LayoutPrintSettingsControl)(UC_Impressao_Geral, UC_Impressao_Geral.TextBox_Nome)
                                                                    End If
                                                                    Carregando = False
                                                                    _DC.Start()
                                                                End Sub, False)

            _Espera_Circular_Editar = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Opens a blank record and returns False only when Verificar_DChecker is True and the user
    ''' keeps the pending edits.
    ''' </summary>
    Public Function Novo(Optional ByVal Verificar_DChecker As Boolean = False,
                         Optional ByVal Novo_Codigo As Object = 0, Optional ByVal Ignorar_Foco As Boolean = False) As Boolean _
                         Implements ITela_Edicao_Local.Novo
        If Verificar_DChecker Then
            If Not _DC.Confirma_Cancelar_Alteracoes(Button_Gravar, , False) Then
                Return False
            End If
        End If

        ' The grid is cleared before Nova_Linha, so the grid and the controller both end up empty.
        ' _Tela_Pai must already be set by Configura for the next call.
        Grid_Layout.Lista_Itens.Clear()
        _Controlador_Layout.Nova_Linha()
        _Tela_Pai.Exibe_Tela_Edicao()
        ComboBox_Formato_Layout.SelectedIndex = 0
        ComboBox_Tipo_Layout.SelectedIndex = 0

        Slider_Menu.Seleciona_UserControl(Of LayoutPrintSettingsControl)(UC_Impressao_Geral, Me.UC_Impressao_Geral.TextBox_Nome)

        Return True
    End Function

    ''' <summary>
    ''' Focuses the type combo unless Ignorar_Foco is set. Valor_Localizar is not used here.
    ''' </summary>
    Public Sub Setar_Foco(Optional ByVal Valor_Localizar As Object = 0, Optional ByVal Ignorar_Foco As Boolean = False) Implements ITela_Edicao_Local.Setar_Foco
        If Ignorar_Foco Then Exit Sub
        'Seta o foco no primeiro campo
        ComboBox_Tipo_Layout.Focus()
    End Sub

    ''' <summary>
    ''' Copies layout items in either direction. True writes grid items and non-printing lines into
    ''' the controller's lists; False rebuilds the grid and its line checkboxes from those lists.
    ''' </summary>
    Private Sub Converte_Lista_Itens(Converte_Para_Classe_Dados As Boolean)
        If Converte_Para_Classe_Dados Then

            ' The controller's field list is cleared and refilled, so after this loop it holds
            ' exactly the items on the grid.
            Controlador_Layout.Controlador_Campos.Lista.Clear()
            For Each item As JaltaRioLayoutConfiguravelItem In Grid_Layout.Lista_Itens
                Dim Campo_Impresso As New Layout_Impressao_Campos
                With Campo_Impresso
                    .Coluna = item.Coluna_Inicio
                    .Linha = item.Linha_Inicio
                    .Largura = item.Largura
                    .Altura = item.Altura
                    .Campo_Banco = item.Nome_Campo_Banco
                    .Tabela_Banco = item.Tabela_Banco
                    ' Runtime types are compared exactly, so derived item classes are matched by
                    ' their own branch, and only plain text items reach the Else branch.
                    If item.GetType Is GetType(JaltaRioLayoutConfiguravelItem_Imagem) Then
                        Dim Item_Imagem = CType(item, JaltaRioLayoutConfiguravelItem_Imagem)
                        .Imagem = Item_Imagem.Imagem_String
                        .Campo_Nome = "Imagem"
                        .Tipo_Campo = Ex_Enumeradores.Ler_Codigo(Classe_Layout_Impressao.Tipos_Campo.Imagem)
                    ElseIf item.GetType Is GetType(JaltaRioLayoutConfiguravelItem_Borda) Then
                        .Campo_Nome = "Borda"
                        Dim Item_Borda = CType(item, JaltaRioLayoutConfiguravelItem_Borda)
                        ' Any positive corner radius is stored as a rounded border. Loading back
                        ' uses a radius of 5, so a border with radius 3 returns as 5.
                        .Borda_Arredondada = Item_Borda.Corner_Radius_Borda > 0
                        .Tipo_Campo = Ex_Enumeradores.Ler_Codigo(Classe_Layout_Impressao.Tipos_Campo.Borda)
                    ElseIf item.GetType Is GetType(JaltaRioLayoutConfiguravelItem_Borda_Repeticao) Then
                        .Campo_Nome = "Repeticao"
                        .Tipo_Campo = Ex_Enumeradores.Ler_Codigo(Classe_Layout_Impressao.Tipos_Campo.Linha_Repeticao)
                    ElseIf item.GetType Is GetType(JaltaRioLayoutConfiguravelItem_Borda_Totalizadora) Then
                        .Campo_Nome = "Totalizacao"
                        .Tipo_Campo = Ex_Enumeradores.Ler_Codigo(Classe_Layout_Impressao.Tipos_Campo.Linha_Totalizadora_Campo)
                    Else
                        ' Text items carry a TextBlock as Content. Its text, size and font family
                        ' become the stored name, size and font.
                        Dim Bloco_Texto As TextBlock = CType(item.Content, TextBlock)
                        .Campo_Nome = Bloco_Texto.Text
                        .Tamanho_Fonte = CInt(Bloco_Texto.FontSize)
                        .Fonte = Bloco_Texto.FontFamily.ToString
                        ' When a real dot-matrix font was kept on the item, that font is stored
                        ' instead of the display font, which restores what the load path replaced.
                        If Not String.IsNullOrWhiteSpace(item.Fonte_Real_Matricial) Then
                            .Fonte = item.Fonte_Real_Matricial
                        End If

                        .Negrito = item.Negrito
                        .Italico = item.Italico
                        .Cor_Fonte_Invertida = item.Fonte_Invertida

                        ' A text item is a database field when it names a table or belongs to
                        ' group "OBS"; otherwise it is free text.
                        If Not String.IsNullOrWhiteSpace(.Tabela_Banco) OrElse item.Grupo_Layout = "OBS" Then
                            .Tipo_Campo = Ex_Enumeradores.Ler_Codigo(Classe_Layout_Impressao.Tipos_Campo.Campo_Banco)
                        Else
                            .Tipo_Campo = Ex_Enumeradores.Ler_Codigo(Classe_Layout_Impressao.Tipos_Campo.Texto)
                        End If

                        .Grupo_Layout = item.Grupo_Layout

                        .Orientacao = item.Angulo
                    End If

                    ' The owning record's Ordem is set only when the record already exists (Ordem
                    ' above 0).
                    If Controlador_Layout.Linha IsNot Nothing AndAlso (Controlador_Layout.Linha.Ordem) > 0 Then .Ordem_Layout_Impressao = Controlador_Layout.Linha.Ordem
                    ' The list is created on demand in case the controller has not initialized it
                    ' yet.
                    If Controlador_Layout.Controlador_Campos.Lista Is Nothing Then Controlador_Layout.Controlador_Campos.Inicia_Lista_Editavel()
                    Controlador_Layout.Controlador_Campos.Lista.Add(Campo_Impresso)
                End With
            Next

            ' Each entry of Lista_Linhas_Nao_Imprimir is an object array: element 0 is the line
            ' number, element 1 the last-line flag.
            Controlador_Layout.Controlador_Linhas_Variaveis.Lista.Clear()
            For Each item() As Object In Grid_Layout.Lista_Linhas_Nao_Imprimir
                Dim Linha_Variavel As New Layout_Impressao_Linhas_Variaveis
                With Linha_Variavel
                    .Linha = CInt(item(0))
                    .Ultima_Linha = CBool(item(1))
                    If Controlador_Layout.Controlador_Linhas_Variaveis.Lista Is Nothing Then Controlador_Layout.Controlador_Linhas_Variaveis.Inicia_Lista_Editavel()
                    Controlador_Layout.Controlador_Linhas_Variaveis.Lista.Add(Linha_Variavel)
                End With
            Next
            ' Ends the grid-to-controller direction, so the rebuild below runs only when the flag
            ' is False.
            Exit Sub
        End If


        ' Rebuilds the grid from the stored fields, so any unsaved grid items are dropped.
        Grid_Layout.Lista_Itens.Clear()
        For Each Campo_Impresso As Layout_Impressao_Campos In Controlador_Layout.Controlador_Campos.Lista
            Dim Linha_Layout As Classe_Item_Layout = Nothing
            ' The colour source is looked up by layout type and field name only for database
            ' fields. Other text items fall back to Aqua background and Black text.
            If Not String.IsNullOrWhiteSpace(Campo_Impresso.Campo_Banco) Then
                Linha_Layout = Controlador_Layout.Retorna_Classe(Ex_Enumeradores.Ler_Item(Of Enumerador.Layout_Configuravel.Enum_Tipos_Layout, String)(Controlador_Layout.Linha.Tipo_Layout, False), Campo_Impresso.Campo_Nome)
            End If
            Dim Item_Gerado As JaltaRioLayoutConfiguravelItem
            Select Case Campo_Impresso.Tipo_Campo
                Case Ex_Enumeradores.Ler_Codigo(Classe_Layout_Impressao.Tipos_Campo.Imagem)
                    Dim conv As New ImageSourceConverter
                    Item_Gerado = New JaltaRioLayoutConfiguravelItem_Imagem(Campo_Impresso.Imagem)
                    ' Zero maximum size on each item type, in every case of this switch.
                    Item_Gerado.Altura_Maxima = 0
                    Item_Gerado.Largura_Maxima = 0
                Case Ex_Enumeradores.Ler_Codigo(Classe_Layout_Impressao.Tipos_Campo.Borda)
                    Item_Gerado = New JaltaRioLayoutConfiguravelItem_Borda
                    Item_Gerado.Altura_Maxima = 0
                    Item_Gerado.Largura_Maxima = 0
                    ' Stored rounded borders are shown with a corner radius of 5; square ones with
                    ' 0.
                    CType(Item_Gerado, JaltaRioLayoutConfiguravelItem_Borda).Corner_Radius_Borda = If(Campo_Impresso.Borda_Arredondada = True, 5, 0)
                Case Ex_Enumeradores.Ler_Codigo(Classe_Layout_Impressao.Tipos_Campo.Linha_Repeticao)
                    Item_Gerado = New JaltaRioLayoutConfiguravelItem_Borda_Repeticao
                    Item_Gerado.Altura_Maxima = 0
                    Item_Gerado.Largura_Maxima = 0
                Case Ex_Enumeradores.Ler_Codigo(Classe_Layout_Impressao.Tipos_Campo.Linha_Totalizadora_Campo)
                    Item_Gerado = New JaltaRioLayoutConfiguravelItem_Borda_Totalizadora
                    Item_Gerado.Altura_Maxima = 0
                    Item_Gerado.Largura_Maxima = 0
                Case Else
                    Dim Fonte As String
                    ' A blank or missing font becomes "Segoe UI". Format "M" always displays
                    ' "Courier New", and keeps the stored font in Fonte_Real_Matricial so the save
                    ' path can write it back.
                    Fonte = If(Campo_Impresso.Fonte IsNot Nothing AndAlso Campo_Impresso.Fonte.Trim.Length <> 0, CStr(Campo_Impresso.Fonte), "Segoe UI")
                    If Controlador_Layout.Linha.Formato_Layout = "M" Then Fonte = "Courier New"

                    Item_Gerado = New JaltaRioLayoutConfiguravelItem()
                    If Controlador_Layout.Linha.Formato_Layout = "M" Then Item_Gerado.Fonte_Real_Matricial = CStr(Campo_Impresso.Fonte)
                    Item_Gerado.Tamanho_Fonte = Campo_Impresso.Tamanho_Fonte
                    Item_Gerado.Altura_Maxima = 0
                    Item_Gerado.Largura_Maxima = 0
                    ' Inverted fields swap the two colours: normally the background is Cor and the
                    ' text Cor_Fonte; when inverted, the background is Cor_Fonte and the text Cor.
                    Item_Gerado.Background = If(Linha_Layout IsNot Nothing, (If(Not Campo_Impresso.Cor_Fonte_Invertida, Linha_Layout.Cor, Linha_Layout.Cor_Fonte)), Brushes.Aqua)
                    Item_Gerado.Foreground = If(Linha_Layout IsNot Nothing, (If(Not Campo_Impresso.Cor_Fonte_Invertida, Linha_Layout.Cor_Fonte, Linha_Layout.Cor)), Brushes.Black)
                    ' A stored size of 0 is shown at 10 points. Bold and italic flags map to the
                    ' TextBlock's weight and style.
                    Item_Gerado.Content = New TextBlock With {.Text = Campo_Impresso.Campo_Nome, .FontSize = If(Campo_Impresso.Tamanho_Fonte <> 0, Campo_Impresso.Tamanho_Fonte, 10), .FontFamily = New FontFamily(Fonte), .FontWeight = If(Campo_Impresso.Negrito, FontWeights.Bold, FontWeights.Normal), .FontStyle = If(Campo_Impresso.Italico, FontStyles.Italic, FontStyles.Normal)}
                    Item_Gerado.Negrito = Campo_Impresso.Negrito
                    Item_Gerado.Italico = Campo_Impresso.Italico
                    Item_Gerado.Fonte_Invertida = Campo_Impresso.Cor_Fonte_Invertida
                    Item_Gerado.Grupo_Layout = Campo_Impresso.Grupo_Layout
                    Item_Gerado.Angulo = Campo_Impresso.Orientacao
            End Select
            ' Position, size and database binding are copied for every item type after the
            ' type-specific setup.
            Item_Gerado.Coluna_Inicio = Campo_Impresso.Coluna
            Item_Gerado.Linha_Inicio = Campo_Impresso.Linha
            Item_Gerado.Largura = Campo_Impresso.Largura
            Item_Gerado.Altura = Campo_Impresso.Altura
            Item_Gerado.Nome_Campo_Banco = Campo_Impresso.Campo_Banco
            Item_Gerado.Tabela_Banco = Campo_Impresso.Tabela_Banco
            Grid_Layout.Lista_Itens.Add(Item_Gerado)
        Next

        ' All line checkboxes are unchecked first, so only lines stored as variable end up
        ' checked.
        For Each item As CheckBox In Grid_Layout.Lista_Checkboxes
            item.IsChecked = False
        Next

        For Each item As Layout_Impressao_Linhas_Variaveis In Controlador_Layout.Controlador_Linhas_Variaveis.Lista
            ' Stored line numbers start at 1, as Lista_Linhas_Nao_Imprimir gives them; entries outside
            ' the checkbox count are ignored rather than indexed out of range.
            If item.Linha > 0 AndAlso Grid_Layout.Lista_Checkboxes.Count >= item.Linha Then
                Grid_Layout.Lista_Checkboxes.Item(item.Linha - 1).IsChecked = True
            End If
        Next

    End Sub

    ''' <summary>
    ''' Imports a layout from a file chosen without an extension filter.
    ''' </summary>
    Private Sub Importar_Arquivo_Shop8()
        Dim d As New System.Windows.Forms.OpenFileDialog()
        d.Multiselect = False
        With d
            If .ShowDialog <> System.Windows.Forms.DialogResult.Cancel Then
                If .FileName.Length = 0 Then Exit Sub
                ' Tells the dirty checker, with True, before the controller's record is replaced
                ' by the imported one.
                _DC.Forcar_Carregar(True)
                Try

                    Controlador_Layout.Importa_Arquivo_Shop8(d.FileName)
                    Converte_Lista_Itens(False)

                    ' After a successful import, _Importado_S8 makes later format changes adapt
                    ' the fields instead of clearing them.
                    _Importado_S8 = True
                    Importou_Layout = True
                    Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "O layout foi importado com mais 20mm de altura e largura. " & vbCrLf &
                           " Você deve alterar os campos do layout de acordo e depois redimensionar os novamente o layout para o tamanho correto.")
                Catch ex As Exception
                    Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Erro", ex.Message)
                End Try
            End If
        End With
    End Sub

    ''' <summary>
    ''' Imports one of the six layout file kinds. The filter order LT9, TO9, RB9, CC9, EP9, EM9 must
    ''' match Enum_Importar_Exportar_Arquivos for the type mapping below.
    ''' </summary>
    Private Sub Importar_Arquivo()
        Dim d As New System.Windows.Forms.OpenFileDialog()
        d.Multiselect = False
        d.Filter = "Arquivo de Layout (*.LT9)|*.LT9|Arquivo de Layout (*.TO9)|*.TO9|Arquivo de Layout (*.RB9)|*.RB9|Arquivo de Layout (*.CC9)|*.CC9|Arquivo de Layout (*.EP9)|*.EP9|Arquivo de Layout (*.EM9)|*.EM9"
        With d
            If .ShowDialog <> System.Windows.Forms.DialogResult.Cancel Then
                If .FileName.Length = 0 Then Exit Sub
                ' Called without arguments here, unlike the True passed on the other import path.
                _DC.Forcar_Carregar()
                Try
                    Dim Filtro As String = ""
                    ' The type passed to Importa_Arquivo comes from the dialog's FilterIndex (one-based,
                    ' in the enum's order), not from the file extension. When no case matches, it stays empty.
                    Select Case CStr(Ex_Enumeradores.Ler_Item(Of Enumerador.Layout_Configuravel.Enum_Importar_Exportar_Arquivos, Integer)(CInt(.FilterIndex) - 1))
                        Case Enumerador.Layout_Configuravel.Enum_Importar_Exportar_Arquivos.LT9
                            Filtro = Enumerador.Layout_Configuravel.Enum_Tipos_Layout.Layout
                        Case Enumerador.Layout_Configuravel.Enum_Importar_Exportar_Arquivos.TO9
                            Filtro = Enumerador.Layout_Configuravel.Enum_Tipos_Layout.Transportadora
                        Case Enumerador.Layout_Configuravel.Enum_Importar_Exportar_Arquivos.RB9
                            Filtro = Enumerador.Layout_Configuravel.Enum_Tipos_Layout.Recibo
                        Case Enumerador.Layout_Configuravel.Enum_Importar_Exportar_Arquivos.CC9
                            Filtro = Enumerador.Layout_Configuravel.Enum_Tipos_Layout.Etiquetas
                        Case Enumerador.Layout_Configuravel.Enum_Importar_Exportar_Arquivos.EP9
                            Filtro = Enumerador.Layout_Configuravel.Enum_Tipos_Layout.Requisicao
                        Case Enumerador.Layout_Configuravel.Enum_Importar_Exportar_Arquivos.EM9
                            Filtro = Enumerador.Layout_Configuravel.Enum_Tipos_Layout.Transportadora_Em_Massa
                    End Select

                    ' For example, picking the third filter gives FilterIndex 3 and enum position
                    ' 2. If that entry is RB9, the type passed is Recibo, whatever extension the
                    ' file actually has.
                    Controlador_Layout.Importa_Arquivo(d.FileName, Filtro)
                    Converte_Lista_Itens(False)
                    Importou_Layout = True
                    Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "Arquivo importado com sucesso.")
                Catch ex As Exception
                    Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Erro", ex.Message)
                End Try

            End If
        End With
    End Sub

    ''' <summary>
    ''' Answers the grid when it builds its line checkboxes, replacing the ByRef list with the
    ''' zero-based indexes of the stored variable lines.
    ''' </summary>
    Private Sub Grid_Layout_Criou_CheckBoxes(ByRef Lista_Linhas_Marcadas As List(Of Integer)) Handles Grid_Layout.Criou_CheckBoxes
        If Controlador_Layout Is Nothing OrElse Controlador_Layout.Controlador_Linhas_Variaveis Is Nothing OrElse
            Controlador_Layout.Controlador_Linhas_Variaveis.Lista Is Nothing Then Exit Sub
        Lista_Linhas_Marcadas = (From item As Layout_Impressao_Linhas_Variaveis In Controlador_Layout.Controlador_Linhas_Variaveis.Lista Select (item.Linha - 1)).ToList

    End Sub

    ''' <summary>
    ''' Delete removes the selected item, the same as Button_Apaga_Campo, but with no message when
    ''' nothing is selected.
    ''' </summary>
    Private Sub Grid_Layout_KeyDown(sender As Object, e As KeyEventArgs) Handles Grid_Layout.KeyDown

        If Grid_Layout.SelectedItem Is Nothing Then Exit Sub

        Select Case e.Key
            Case Key.Delete
                Grid_Layout.Remove_Item_Selecionado()
        End Select

    End Sub

    ''' <summary>
    ''' Shows a description of the selected item in the layout panel, and clears it when nothing is
    ''' selected.
    ''' </summary>
    Private Sub Grid_Layout_SelectionChanged() Handles Grid_Layout.SelectionChanged
        If UC_Impressao_Layout Is Nothing Then Exit Sub

        UC_Impressao_Layout.Textblock_Detalhes.Text = ""
        If Grid_Layout.SelectedItem Is Nothing Then
            Exit Sub
        End If

        Dim Item As JaltaRioLayoutConfiguravelItem = CType(Grid_Layout.SelectedItem, JaltaRioLayoutConfiguravelItem)
        Dim NomeDescricao As String = ""
        Dim Fonte As String = ""
        ' Only plain text items report a font. Borders, repeat and total lines, and images report
        ' just their kind.
        If Item.GetType Is GetType(JaltaRioLayoutConfiguravelItem) Then
            NomeDescricao = CType(Item.Content, TextBlock).Text

            If Controlador_Layout.Linha.Formato_Layout = "M" Then
                ' For format "M", the stored font is found by matching the field with the same
                ' name, height, width, column and line. If none matches, Fonte_Real_Matricial is
                ' shown when set.
                Dim Campo_Texto = (From Campo As Layout_Impressao_Campos In Controlador_Layout.Controlador_Campos.Lista
                                   Where Campo.Campo_Nome = NomeDescricao And Campo.Altura = Item.Altura And Campo.Largura = Item.Largura And Campo.Coluna = Item.Coluna_Inicio And Campo.Linha = Item.Linha_Inicio).FirstOrDefault

                If Campo_Texto Is Nothing Then
                    If Not String.IsNullOrWhiteSpace(Item.Fonte_Real_Matricial) Then
                        Fonte = "Fonte: " & Item.Fonte_Real_Matricial
                    End If
                Else
                    Fonte = "Fonte: " & Campo_Texto.Fonte
                End If
            Else
                ' Other formats show the displayed font family and the item's font size.
                Fonte = "Fonte: " & Item.Content.FontFamily.ToString & ", Tamanho: " & Item.Tamanho_Fonte & "."
            End If

        ElseIf Item.GetType Is GetType(JaltaRioLayoutConfiguravelItem_Borda) Then
            NomeDescricao = "Borda"
        ElseIf Item.GetType Is GetType(JaltaRioLayoutConfiguravelItem_Borda_Repeticao) Then
            NomeDescricao = "Borda Repetição"
        ElseIf Item.GetType Is GetType(JaltaRioLayoutConfiguravelItem_Borda_Totalizadora) Then
            NomeDescricao = "Borda Totalizadora"
        ElseIf Item.GetType Is GetType(JaltaRioLayoutConfiguravelItem_Imagem) Then
            NomeDescricao = "Imagem"
        End If

        ' Grid positions are zero-based and shown one-based: an item at Linha_Inicio 0 and
        ' Coluna_Inicio 2 reads "Linha Inicial: 1, Coluna Inicial: 3."
        NomeDescricao &= ": Linha Inicial: " & (Item.Linha_Inicio + 1) & ", Coluna Inicial: " & (Item.Coluna_Inicio + 1) & "."
        NomeDescricao &= vbCrLf & "Altura: " & Item.Altura & ", Largura: " & Item.Largura & "."

        If Not String.IsNullOrWhiteSpace(Fonte) Then
            NomeDescricao &= vbCrLf & Fonte
        End If

        UC_Impressao_Layout.Textblock_Detalhes.Text = NomeDescricao
    End Sub

    ''' <summary>
    ''' Asks before a type change clears the grid, and puts the previous type back when the user
    ''' declines.
    ''' </summary>
    Private Sub Valida_Alteracao_Tipo_Layout(ByVal Item_Anterior As Object)
        If Nao_Validar Then Exit Sub

        ' Both codes are read now, because the dialog answers later, after the combos may have
        ' changed. Codigo_Anterior is taken from the field-list combo, and null when it has no
        ' selection.
        Dim Codigo_Novo As String = CStr(ComboBox_Tipo_Layout.SelectedItem.Codigo)
        Dim Codigo_Anterior As String = UC_Impressao_Layout.ComboBox_Campos.SelectedItem?.ToString
        Dim Dialogo As New S9_Funcoes.Dialogo(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", "Ao alterar o tipo de layout a grade de campos será reiniciada." & vbCrLf & "Deseja Continuar?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não")
        AddHandler Dialogo.Dialogo_Concluido,
            Sub(D, ev)
                If D.Botao_Selecionado = "Sim" Then
                    ' _Nao_Alterar keeps the type combo handler from running again while the
                    ' controller is reset and the new field list and visibility are applied.
                    _Nao_Alterar = True
                    Grid_Layout.Lista_Itens.Clear()
                    Controlador_Layout.Limpa_Dados(True)
                    Controlador_Layout.Altera_Lista_Selecionada(Codigo_Novo, Codigo_Anterior)
                    Controlador_Layout.Verifica_Visibilidade_Campos(Codigo_Novo)
                    _Nao_Alterar = False
                Else
                    _Nao_Alterar = True
                    ' Putting the old item back raises SelectionChanged, which returns at once
                    ' because _Nao_Alterar is set.
                    ComboBox_Tipo_Layout.SelectedItem = Item_Anterior
                    _Nao_Alterar = False
                End If
            End Sub

    End Sub

    ''' <summary>
    ''' Same confirm-or-restore pattern for the format combo. On "Sim", the grid and controller are
    ''' cleared, but no field list is reselected.
    ''' </summary>
    Private Sub Valida_Alteracao_Formato(ByVal Item_Anterior As Object)
        If Nao_Validar Then Exit Sub

        Dim Dialogo As New S9_Funcoes.Dialogo(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", "Ao alterar o formato de layout a grade de campos será reiniciada." & vbCrLf & "Deseja Continuar?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"})
        AddHandler Dialogo.Dialogo_Concluido,
            Sub(D, ev)
                If D.Botao_Selecionado = "Sim" Then
                    _Nao_Alterar = True
                    Grid_Layout.Lista_Itens.Clear()
                    Controlador_Layout.Limpa_Dados(True)
                    _Nao_Alterar = False
                Else
                    _Nao_Alterar = True
                    ComboBox_Formato_Layout.SelectedItem = Item_Anterior
                    _Nao_Alterar = False
                End If
            End Sub
    End Sub

    ''' <summary>
    ''' Follows single margin changes on the record into the screen's margin properties. Requisicao
    ''' and Transportadora_Em_Massa layouts are skipped, so their margins stay as set elsewhere.
    ''' </summary>
    Private Sub _Controlador_Layout_Campo_Linha_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Handles _Controlador_Layout.Campo_Linha_PropertyChanged
        If New String() {Ex_Enumeradores.Ler_Codigo(Enumerador.Layout_Configuravel.Enum_Tipos_Layout.Requisicao),
            Ex_Enumeradores.Ler_Codigo(Enumerador.Layout_Configuravel.Enum_Tipos_Layout.Transportadora_Em_Massa)}.Contains(Controlador_Layout.Linha.Tipo_Layout) Then Exit Sub

        Select Case e.PropertyName
            Case "Margem_Superior"
                Margem_Superior = CInt(Controlador_Layout.Linha.Margem_Superior)
            Case "Margem_Inferior"
                Margem_Inferior = CInt(Controlador_Layout.Linha.Margem_Inferior)
            Case "Margem_Esquerda"
                Margem_Esquerda = CInt(Controlador_Layout.Linha.Margem_Esquerda)
            Case "Margem_Direita"
                Margem_Direita = CInt(Controlador_Layout.Linha.Margem_Direita)

        End Select
    End Sub

    ''' <summary>
    ''' When the controller's whole record is replaced, all four margins are copied at once, with
    ''' the same two layout types skipped.
    ''' </summary>
    Private Sub _Controlador_Layout_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Handles _Controlador_Layout.PropertyChanged
        If e.PropertyName = "Linha" Then
            If New String() {Ex_Enumeradores.Ler_Codigo(Enumerador.Layout_Configuravel.Enum_Tipos_Layout.Requisicao),
                Ex_Enumeradores.Ler_Codigo(Enumerador.Layout_Configuravel.Enum_Tipos_Layout.Transportadora_Em_Massa)}.Contains(Controlador_Layout.Linha.Tipo_Layout) Then Exit Sub
            Margem_Superior = CInt(Controlador_Layout.Linha.Margem_Superior)
            Margem_Inferior = CInt(Controlador_Layout.Linha.Margem_Inferior)
            Margem_Esquerda = CInt(Controlador_Layout.Linha.Margem_Esquerda)
            Margem_Direita = CInt(Controlador_Layout.Linha.Margem_Direita)
        End If
    End Sub

    ''' <summary>
    ''' Passes the controller's Valida_Continuar to this screen's listeners and returns their
    ''' Cancelar answer to the controller.
    ''' </summary>
    Private Sub _Controlador_Layout_Valida_Continuar(ByVal Tipo_Margem As Classe_Layout_Impressao.Tipo_Margem, ByVal Valor_Anterior As Integer, ByVal Valor_Novo As Integer, ByRef Cancelar As Boolean) Handles _Controlador_Layout.Valida_Continuar
        ' ByRef parameters cannot be captured in a lambda, so the value travels through a local.
        ' Dispatcher.Invoke waits for the UI-thread handlers, so a listener that sets True is
        ' copied back into Cancelar before this method returns.
        Dim Cancelar_Local As Boolean = Cancelar
        Application.Current.Dispatcher.Invoke(New Action(Sub() RaiseEvent Valida_Continuar(Tipo_Margem, Valor_Anterior, Valor_Novo, Cancelar_Local)))
        Cancelar = Cancelar_Local
    End Sub

    ''' <summary>
    ''' Opens the record picked in the side search list, after confirming that pending edits may be
    ''' dropped.
    ''' </summary>
    Private Sub Busca_Lateral_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Busca_Lateral.SelectionChanged
        If Busca_Lateral.SelectedIndex = -1 Then Exit Sub
        If Not _DC.Confirma_Cancelar_Alteracoes(Button_Gravar, , False) Then
            Exit Sub
        End If

        ' Selecting the record already open does nothing, which avoids reloading it.
        If Controlador_Layout.Linha.Ordem = CType(Busca_Lateral.SelectedItem, Layout_Impressao).Ordem Then Exit Sub

        ' Editar loads by this Ordem and runs its own discard check as well.
        Editar(CType(Busca_Lateral.SelectedItem, Layout_Impressao).Ordem, False, CType(Busca_Lateral.SelectedItem, Layout_Impressao).Ordem, True)
        ' Focus is set only when the list had no previous selection.
        If e.RemovedItems.Count = 0 Then
            Setar_Foco(CType(Busca_Lateral.SelectedItem, Layout_Impressao).Ordem)
        End If
    End Sub

#Region "LOG"

    'Implementação para o Log

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Every log entry is tied to the current record's Ordem and Nome and to the current branch,
    ''' under the Configuracoes module and this screen's Tela_Enum.
    ''' </summary>
    Public Sub Grava_Log(Descricao As String, Tipo As Funcoes_Util_Dados.Tipo_Log)
        Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Configuracoes, Tela_Enum, Tipo, Funcoes_Util_Dados.Nivel_Log.Normal, Descricao, CLng(Controlador_Layout.Linha.Ordem), 0, Controlador_Layout.Linha.Nome, Ambiente.Filial_Atual.Instancia.Ordem, 0, False)
    End Sub

#End Region
#End Region
#Region "Botões"

    ''' <summary>
    ''' Turns the open record into an unsaved copy: the same data and grid, a new name, active, and
    ''' not the default.
    ''' </summary>
    Private Sub Button_Duplicar_Click(sender As Object, e As RoutedEventArgs) Handles Button_Duplicar.Click
        If Controlador_Layout.Linha IsNot Nothing Then
            Try
                Dim Copia As New Layout_Impressao
                With Controlador_Layout.Linha
                    ' Ordem is excluded, so the copy never takes the source's Ordem. When saved,
                    ' it goes through the insert permission rather than the change permission.
                    Objetos.Transfere_Dados(Controlador_Layout.Linha, Copia, {"Ordem"})
                End With

                With Copia
                    ' For example, "Etiqueta A" becomes "Etiqueta A - Cópia".
                    .Nome = Copia.Nome & " - Cópia"
                    .Ativo = True
                    .Padrao = False
                End With
                ' Both flags block the combo and panel handlers while Nova_Linha and the transfer
                ' replace the record, so the grid is not cleared or its margins reset.
                _Nao_Alterar = True
                UC_Impressao_Geral.Nao_Alterar = True
                Controlador_Layout.Nova_Linha()
                ' The grid is left as it is, so on saving, Converte_Lista_Itens(True) writes the
                ' source's items under the new record.
                Objetos.Transfere_Dados(Copia, Controlador_Layout.Linha)
                UC_Impressao_Geral.Nao_Alterar = False
                _Nao_Alterar = False

                ' Save is enabled by hand, because the record was replaced through code rather
                ' than through an edit.
                Button_Gravar.IsEnabled = True
                _Controlador_Layout.Habilita_Edicao = True
                ' Duplicating is turned off for the unsaved copy, and edits to it are allowed.
                _Controlador_Layout.Habilita_Duplicar = False
            Catch ex As Exception
                Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "Ocorreu um Erro:" & ex.Message, Botao_Focado:=Button_Duplicar)
            End Try
        End If

    End Sub

#End Region

End Class
