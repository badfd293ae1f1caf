' Runs an editing screen for stored documents: a record with a title, an area, a file kept as
' Base64 text in the record and shown in a TX Text Control inside a separate overlay form, plus
' per-employee and per-group access lists. The screen is either hosted by a generic search screen
' (Configura, then Editar or Novo) or opened on its own through Exibir_Sem_Tela_Busca, which sets
' standalone mode before anything else runs. Record data lives in the Classe_Documentos
' controller, which is also the DataContext. A DirtyChecker over Grid_Conteudo decides whether
' unsaved edits must be confirmed and whether saving is enabled. Each dialog, menu, child screen
' or panel placed on top hides the overlay first and restores it when closed, so these calls must
' stay paired on every path.
Imports S9_Funcoes
Imports S9_Funcoes.Seguranca
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports S9_Utilitarios_Dados
Imports S9_DirtyChecker
Imports System.Data.SqlClient
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Recursos
Imports System.Data.Entity
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Sync_Classes
Imports System.Drawing.Printing
Imports S9_Excecao

Public Class DocumentRegistrationScreen
    Implements ITela_Edicao_Local

    ''' <summary>
    ''' Identifies this screen to the log calls in Grava_Log and to the help file opened with F1.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs
        Get
            Return Enumerador.Tela_Origem_Logs.Cadastro_Documentos
        End Get
    End Property

    ''' <summary>
    ''' True only when the screen was opened through Exibir_Sem_Tela_Busca. That changes which
    ''' window owns the overlay, what Loaded does, and how closing and saving behave.
    ''' </summary>
    Private Property Abriu_Sem_Tela_Busca As Boolean
    ''' <summary>
    ''' Declared WithEvents so the "replace file?" confirmation raised in
    ''' B_Adicionar_Documento_Click is answered in _Dialogo_Alterar_Arquivo_Dialogo_Concluido.
    ''' </summary>
    Private WithEvents _Dialogo_Alterar_Arquivo As Dialogo
    ''' <summary>
    ''' Watches Grid_Conteudo for edits. It is paused while a record is swapped in and restarted
    ''' afterwards, so the freshly loaded or saved state becomes the clean baseline.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker
    Private Aux_Area As String
    ''' <summary>
    ''' Set only when a search screen hosts this one. Standalone mode leaves it Nothing, so the
    ''' paths that touch it are guarded by Abriu_Sem_Tela_Busca or Me.Parent.
    ''' </summary>
    Property Tela_Pai As Tela_Busca_Simples(Of S9DbContext, View_Documentos, View_Documentos, Classe_Documentos, DocumentRegistrationScreen)

    ''' <summary>
    ''' Non-Nothing only while the document manager screen is displayed over this one. Loaded checks
    ''' it to choose the overlay position.
    ''' </summary>
    Private _Tela_Gerenciador As Tela_Documentos_Gerenciador
    ''' <summary>
    ''' Spinner shown for the duration of Editar and closed at its end.
    ''' </summary>
    Private _Espera_Circular_Editar As Espera_Circular

    Dim _Titulo As String = "Documentos"

    Property Titulo As String
        Get
            Return _Titulo
        End Get
        Set(value As String)
            _Titulo = value
        End Set
    End Property

    ''' <summary>
    ''' WithEvents so Pesquisa_Concluida can close the search spinner and report search errors.
    ''' </summary>
    Private WithEvents _Controlador As Classe_Documentos

    ''' <summary>
    ''' Mirrors _Menu_Aberto, which is True while the permissions panel is slid open.
    ''' </summary>
    ReadOnly Property Menu_Aberto As Boolean
        Get
            Return _Menu_Aberto
        End Get
    End Property

    Property Controlador() As Classe_Documentos
        Get
            Return _Controlador
        End Get
        Set(value As Classe_Documentos)
            _Controlador = value
        End Set
    End Property

    Private _Menu_Aberto As Boolean = False
    ''' <summary>
    ''' Created only when Exibir_Sem_Tela_Busca starts a search, and cleared again by the
    ''' Pesquisa_Concluida handler.
    ''' </summary>
    Private _Espera_Circular_Pesquisa As Espera_Circular
    ''' <summary>
    ''' Owner window used by Configura when no search screen is given.
    ''' </summary>
    Private _Janela_Externa As Window

    ''' <summary>
    ''' Wrapper around the TX Text Control form that floats over Documento_Placeholder. It is
    ''' created in Configura, so it exists only after that call.
    ''' </summary>
    Private _TXTextControl_Overlay As TextControlOverlay

    Public Property TXTextControl_Overlay As TextControlOverlay
        Get
            Return _TXTextControl_Overlay
        End Get
        Private Set(value As TextControlOverlay)
            _TXTextControl_Overlay = value
        End Set
    End Property

    ''' <summary>
    ''' Menu needed to open the viewer and print screens. Without it, printing is hidden in
    ''' standalone mode.
    ''' </summary>
    Private _Menu_Pai As JaltaRioMenu_Principal = Nothing

    ''' <summary>
    ''' Raised in standalone mode in place of the screen closing itself; the receiver is expected to
    ''' remove the screen.
    ''' </summary>
    Public Event Fechou_Tela()
    ''' <summary>
    ''' Raised in standalone mode after each successful save, carrying the saved row.
    ''' </summary>
    Public Event Gravou_Documento(ByVal Documento As View_Documentos)

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        _DChecker = New DirtyChecker
        ' The checker compares only controls inside Grid_Conteudo. Changes made elsewhere, such as
        ' replacing the file, must set IsDirty by hand.
        _DChecker.Container = Grid_Conteudo

    End Sub

#Region "Busca Lateral de Contatos"
    ''' <summary>
    ''' Vetoes moving the side search while it is disabled or while the user declines to discard
    ''' edits. When the move is allowed, the checker is paused so loading the next record is not
    ''' counted as an edit; Editar restarts it.
    ''' </summary>
    Private Sub Busca_Lateral_Preparando_Para_Mover(ByVal sender As Object, ByRef e As Preparando_Para_MoverEventArgs) Handles Busca_Lateral.Preparando_Para_Mover
        If Not Busca_Lateral.IsEnabled Then
            e.Cancelar_Mover = True
            Exit Sub
        End If

        e.Cancelar_Mover = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?")

        If Not e.Cancelar_Mover Then _DChecker.Pausado = True
    End Sub

    ''' <summary>
    ''' Opens the record picked in the side search. A cleared selection, a refused discard, or the
    ''' record already shown all stop here, so picking the current row does not reload it.
    ''' </summary>
    Private Sub Busca_Lateral_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles Busca_Lateral.SelectionChanged

        If Busca_Lateral.SelectedIndex = -1 Then Exit Sub

        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then Exit Sub

        If Controlador.Linha.Ordem = DirectCast(Busca_Lateral.SelectedItem, View_Documentos).Ordem Then Exit Sub

        Editar(DirectCast(Busca_Lateral.SelectedItem, View_Documentos).Ordem, False, , True)

    End Sub

#End Region

    ''' <summary>
    ''' Hides the overlay before showing the manager screen, because the overlay form would
    ''' otherwise cover it.
    ''' </summary>
    Public Sub Insere_Tela_Documentos_Gerenciador()
        TXTextControl_Overlay.HideForm()

        _Tela_Gerenciador = New Tela_Documentos_Gerenciador
        _Tela_Gerenciador.Tela_Pai = Me

        Modulo_Animacoes.Exibir_Tela(_Tela_Gerenciador, Tela_Raiz, Tela_Em_Si, True)

    End Sub
    ''' <summary>
    ''' The overlay comes back only in the hide animation's callback, after the manager is gone. The
    ''' field is cleared at once, so Loaded no longer counts the manager as present.
    ''' </summary>
    Public Sub Remove_Tela_Documentos_Gerenciador()

        Modulo_Animacoes.Ocultar_Tela(_Tela_Gerenciador, , , , Sub()
                                                                   B_Voltar.Focus()

                                                                   TXTextControl_Overlay.ShowForm()
                                                               End Sub)

        _Tela_Gerenciador = Nothing

    End Sub

    ''' <summary>
    ''' Picks the overlay's owner window in priority order: the window of the search screen's menu,
    ''' then the external window given to Exibir_Sem_Tela_Busca, then this control's own window. It
    ''' reuses the search screen's controller when there is one and creates a controller only when
    ''' none was supplied.
    ''' </summary>
    Public Sub Configura(ByVal Tela_Pai As Tela_Busca_Simples) Implements ITela_Edicao_Local.Configura
        Dim Bind_Zoom As Binding
        Dim Janela_Pai As Window = Nothing

        If Not Tela_Pai Is Nothing Then
            Me.Tela_Pai = Tela_Pai
            Controlador = DirectCast(Tela_Pai, Tela_Busca_Simples(Of S9DbContext, View_Documentos, View_Documentos, Classe_Documentos, DocumentRegistrationScreen)).Controlador
            Janela_Pai = Localiza_Visual_Parent(Of Window)(Tela_Pai.Menu_Pai)
            _Menu_Pai = Tela_Pai.Menu_Pai
        ElseIf Not _Janela_Externa Is Nothing Then
            Janela_Pai = _Janela_Externa
        Else
            Janela_Pai = Localiza_Visual_Parent(Of Window)(Me)
        End If

        If Controlador Is Nothing Then
            Controlador = New Classe_Documentos
        End If

        ' The overlay is rebuilt on each call, so Configura must run before any method that
        ' touches TXTextControl_Overlay.
        _TXTextControl_Overlay = New TextControlOverlay(Documento_Placeholder, Janela_Pai, False)

        'Amarrando o controle do zoom com o zoom interno do txtextcontrol (Gambiarra necessária porque o slider também está sendo utilizado para redimensionar o txtextcontrol, não permitindo o controle)
        Bind_Zoom = New Binding
        ' The binding is two-way, so a zoom applied inside the text control moves the Zoom slider,
        ' and moving the slider changes the zoom.
        Bind_Zoom.Source = Me.Zoom
        Bind_Zoom.Path = New PropertyPath("Value")
        Bind_Zoom.Mode = BindingMode.TwoWay

        TXTextControl_Overlay.TextControl.SetBinding(TXTextControl.WPF.TextControl.ZoomFactorProperty, Bind_Zoom)

        ' The text control is read-only here; the document can only be replaced as a whole through
        ' Trocar_Arquivo_Registro.
        TXTextControl_Overlay.TextControl.EditMode = TXTextControl.EditMode.ReadOnly
        TXTextControl_Overlay.HideForm()
        TXTextControl_Overlay.ShowForm()

        ' XAML bindings resolve against the controller, so a new controller must be reassigned
        ' here to take effect.
        Me.DataContext = Controlador

    End Sub

    ''' <summary>
    ''' Looks up a record on a worker thread behind a spinner, then refreshes the UI on the
    ''' dispatcher. Volta_Primeira_Aba and Usar_Ordem are accepted by this method. When the lookup
    ''' fails and Procura_Codigo is 0, the parent's controller gets a blank row and the user is told
    ''' the record was not found. A nonzero Procura_Codigo skips that reset and the message.
    ''' </summary>
    Public Overloads Async Sub Editar(ByVal Valor_Localizar As Object, Optional ByVal Volta_Primeira_Aba As Boolean = True, Optional _
                                Procura_Codigo As Object = 0, Optional ByVal Usar_Ordem As Boolean = False) Implements ITela_Edicao_Local.Editar
        Dim Via As Guid

        _Espera_Circular_Editar = New Espera_Circular
        Modulo_Animacoes.Exibir_Tela(_Espera_Circular_Editar, Tela_Raiz, Tela_Em_Si, True)

        ' Writes a start entry and returns the Guid that pairs it with the closing entry written
        ' after the lookup.
        Via = GravarLogVia(Enumerador.Tela_Origem_Logs.Carrega_Documento, Ambiente.Usuario_Atual.Instancia.Ordem)

        ' The permissions panel is made on its first read: read here, on the screen's thread, since a
        ' screen opened from the search comes here with no Novo before.
        Dim Permissoes = UC_Permissoes

        ' Acha1 and the security loads block on the database, so they run off the UI thread.
        ' Anything that touches controls from inside goes through Dispatcher.BeginInvoke.
        Await Task.Run(Sub()
                           With Controlador

                               If Not .Acha1(Valor_Localizar) Then
                                   Dispatcher.BeginInvoke(
                                       Sub()
                                           If Procura_Codigo = 0 Then
                                               _Tela_Pai.Controlador.Nova_Linha()

                                               Dialogo_Modal.Mostrar("Atenção", "O registro não foi encontrado.", Me.B_Novo)
                                               Texto_Titulo.Focus()
                                           End If
                                       End Sub)

                               Else
                                   ' The security context is pointed at the found record's Ordem
                                   ' before the employee and group lists are filled, so the
                                   ' permissions panel shows that record's access lists.
                                   UC_Permissoes.Controlador_Escritorio_Seguranca.Inicializa_Contexto_Seguranca()
                                   UC_Permissoes.Controlador_Escritorio_Seguranca.Ordem_Pai = Controlador.Linha.Ordem
                                   Controlador.Acha_Seguranca_Funcionario(UC_Permissoes.Controlador_Escritorio_Seguranca)

                                   Controlador.Acha_Seguranca_Grupo(UC_Permissoes.Controlador_Escritorio_Seguranca)

                               End If

                           End With

                       End Sub)

        ' Passing Via closes the log entry opened above, whether or not the record was found.
        GravarLogVia(Enumerador.Tela_Origem_Logs.Carrega_Documento, Ambiente.Usuario_Atual.Instancia.Ordem, Via)

        ' These steps run after the spinner animation ends. A screen that is not yet hosted asks
        ' the parent search screen to show it (Loaded then renders the document); one already
        ' hosted renders the saved record's document here, as Loaded does. The overlay stays
        ' hidden while the permissions panel is open, and the checker restarts on the loaded record.
        Modulo_Animacoes.Ocultar_Tela(_Espera_Circular_Editar, , , , Sub()
                                                                        If Me.Parent Is Nothing Then
                                                                            _Tela_Pai.Exibe_Tela_Edicao()
                                                                        ElseIf Not Abriu_Sem_Tela_Busca AndAlso Controlador.Linha.Ordem <> 0 Then
                                                                            Carregar_Documento_Editar()
                                                                        End If

                                                                        If Not _Menu_Aberto Then
                                                                            TXTextControl_Overlay.ShowForm()
                                                                        End If

                                                                        Busca_Lateral.IsEnabled = True

                                                                        Setar_Foco()

                                                                        Me.DataContext = Controlador

                                                                        _DChecker.Start()
                                                                    End Sub)

    End Sub

    ''' <summary>
    ''' Resets the screen to a blank record. It returns False only when Verificar_DChecker is True
    ''' and the user keeps unsaved edits. A nonzero Novo_Codigo keeps the current row and leaves the
    ''' checker untouched; with 0, the checker is paused around Nova_Linha and restarted at the end
    ''' so the blank record becomes the baseline.
    ''' </summary>
    Public Overloads Function Novo(Optional ByVal Verificar_DChecker As Boolean = False, Optional ByVal Novo_Codigo As Object = 0,
                    Optional ByVal Ignorar_Foco As Boolean = False) As Boolean Implements ITela_Edicao_Local.Novo

        ' A screen not yet in the visual tree asks its search screen to display it before clearing
        ' anything.
        If Me.Parent Is Nothing Then
            _Tela_Pai.Exibe_Tela_Edicao()
        End If

        If Verificar_DChecker AndAlso Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then Return False

        Funcoes.Limpa_Mensagens_Erro(Me)

        B_Gravar.Ocultar_Gravado()
        Busca_Lateral.Limpar()

        If Novo_Codigo = 0 Then
            _DChecker.Pausado = True
            Controlador.Nova_Linha()
        End If

        ' Clears the displayed document, since a new row has no file yet.
        TXTextControl_Overlay.TextControl.ResetContents()

        ' The access lists start empty with only the current user added. Ordem 0 keeps them
        ' detached until the first save sets Ordem_Pai.
        UC_Permissoes.Controlador_Escritorio_Seguranca.Ordem_Pai = 0
        UC_Permissoes.Controlador_Escritorio_Seguranca.Limpa_Listas_Seguranca()
        UC_Permissoes.Controlador_Escritorio_Seguranca.Adiciona_Funcionario(Ambiente.Usuario_Atual.Instancia.Ordem, True)

        Setar_Foco(Novo_Codigo, Ignorar_Foco)

        If Novo_Codigo = 0 Then _DChecker.Start()

        Return True
    End Function

    ''' <summary>
    ''' Both parameters are accepted here; focus always moves to the next focusable element from
    ''' this control.
    ''' </summary>
    Public Sub Setar_Foco(Optional ByVal Valor_Localizar As Object = 0, Optional ByVal Ignorar_Foco As Boolean = False) Implements ITela_Edicao_Local.Setar_Foco
        MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

#Region "Troca de arquivo em registro existente"
    ''' <summary>
    ''' Returns whether the chosen file may be used, applying three thresholds on FileInfo.Length.
    ''' Over 300 KB the user confirms once. Over 600 KB the user confirms again, and the later
    ''' answer replaces the earlier one. Over 2 MB the file is refused whatever was answered.
    ''' Example: a 700 KB file has 716800 bytes, passes both 307200 and 614400, and so produces two
    ''' prompts; the second answer decides.
    ''' </summary>
    Private Function Validar_Tamanho_Arquivo(ByVal Caminho_Arquivo As String)
        Dim Info_Arquivo As FileInfo
        Dim Tamanho As Long

        If Not IO.File.Exists(Caminho_Arquivo) Then
            TXTextControl_Overlay.HideForm()
            Dialogo_Modal.Mostrar("Atenção", "Arquivo inexistente!", Me.B_Adicionar_Documento)
            TXTextControl_Overlay.ShowForm()
        End If

        Validar_Tamanho_Arquivo = True

        Info_Arquivo = New FileInfo(Caminho_Arquivo)
        Tamanho = Info_Arquivo.Length

        If Tamanho > 300 * 1024 Then
            TXTextControl_Overlay.HideForm()
            Validar_Tamanho_Arquivo = Dialogo_Modal.Mostrar("Atenção",
                                              "O arquivo que você está inserindo é muito grande." & vbNewLine &
                                              "Você tem certeza que deseja inserir este arquivo?", Me.B_Adicionar_Documento, New String() {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, , "OK") = "Sim"
            TXTextControl_Overlay.ShowForm()
        End If

        If Tamanho > 600 * 1024 Then
            TXTextControl_Overlay.HideForm()
            Validar_Tamanho_Arquivo = Dialogo_Modal.Mostrar("Atenção",
                                              "O arquivo que você está inserindo é muito grande." & vbNewLine &
                                              "Inserir arquivo grandes pode resultar em lentidão ao acessar registros. " & vbNewLine &
                                              "Você tem certeza que deseja inserir este arquivo?", Me.B_Adicionar_Documento, New String() {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, , "OK") = "Sim"
            TXTextControl_Overlay.ShowForm()
        End If

        If Tamanho > 2 * 1024 * 1024 Then
            TXTextControl_Overlay.HideForm()
            Dialogo_Modal.Mostrar("Atenção", "O arquivo selecionado é maior do que o tamanho máximo suportado.", Me.B_Adicionar_Documento)
            TXTextControl_Overlay.ShowForm()

            Validar_Tamanho_Arquivo = False
        End If

        Return Validar_Tamanho_Arquivo

    End Function

    ''' <summary>
    ''' Lets the user pick a file, checks its size, hands it to the controller, then renders the
    ''' row's Base64 Arquivo in the text control by dispatching on Tipo_Stream. It ends by marking
    ''' the screen dirty, since the file does not pass through any control the checker watches.
    ''' </summary>
    Private Sub Trocar_Arquivo_Registro()

        Dim Abrir As New Forms.OpenFileDialog With {
                        .Multiselect = False,
                        .Filter = "Arquivos de Texto (*.TXT, *.DOC, *.DOCX, *.RTF, *.XML, *.PDF)|*.TXT; *.DOC; *.DOCX; *.RTF; *.XML; *.PDF|Arquivo HTM (*.HTM, *.HTML)|*.htm; *.html|Imagens (*.PNG, *.JPG, *.BMP, *.GIF)|*.png; *.jpg; *.bmp; *.gif"
                        }


        ' These settings are passed only in the final branch below, which loads the bytes with
        ' Tipo_Stream as the stream type.
        Dim Carregar As New TXTextControl.LoadSettings With {.PDFImportSettings = CType(4, TXTextControl.PDFImportSettings)}

        If Abrir.ShowDialog() <> System.Windows.Forms.DialogResult.Cancel Then

            If Abrir.FileName = String.Empty Then Exit Sub

            If Not Validar_Tamanho_Arquivo(Abrir.FileName) Then Exit Sub

            Try
                ' A failure here shows the message and returns before the displayed document is
                ' cleared, so the previous content stays visible.
                Controlador.Carrega_Novo_Arquivo(Abrir.FileName)
            Catch ex As Exception
                TXTextControl_Overlay.HideForm()
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,,,,,,, B_Adicionar_Documento,
                               Sub()
                                   TXTextControl_Overlay.ShowForm()
                               End Sub, "", TextAlignment.Center, False, True)
                Exit Sub
            End Try

            ' The control is emptied and its layout refreshed before the new content is loaded, so
            ' nothing from the previous document remains.
            TXTextControl_Overlay.TextControl.ResetContents()
            TXTextControl_Overlay.TextControl.Clear()

            TXTextControl_Overlay.TextControl.UpdateLayout()

            ' For Tipo_Stream 9999, the bytes are decoded with System.Drawing and inserted as a
            ' picture instead of being loaded as a text document.
            If Controlador.Linha.Tipo_Stream = 9999 Then
                Dim ms As IO.MemoryStream = New IO.MemoryStream(Convert.FromBase64String(Controlador.Linha.Arquivo))
                TXTextControl_Overlay.Inserir_Imagem(New TXTextControl.Image(System.Drawing.Image.FromStream(ms)))
            ElseIf Controlador.Linha.Tipo_Stream = 4 Then
                Try
                    Dim Caminho_Completo As String

                    Caminho_Completo = Ambiente.Sistema.StartUpPath & "\" & Controlador.Linha.Nome_Arquivo

                    Classe_Documentos.Gravar_Documento_Disco(Convert.FromBase64String(Controlador.Linha.Arquivo), Caminho_Completo)

                    TXTextControl_Overlay.TextControl.Load(Caminho_Completo, TXTextControl.StreamType.HTMLFormat)

                Catch ex As Exception
                    TXTextControl_Overlay.HideForm()
                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,,,,,,, B_Novo,
                                   Sub()
                                       TXTextControl_Overlay.ShowForm()
                                   End Sub, "", TextAlignment.Center, False, True)
                End Try
            ElseIf Controlador.Linha.Tipo_Stream = 16 Then
                ' Type 16 loads the raw bytes with a fixed binary stream type in place of the
                ' stored value.
                TXTextControl_Overlay.TextControl.Load(Convert.FromBase64String(Controlador.Linha.Arquivo), CType(1, TXTextControl.BinaryStreamType))
            Else
                TXTextControl_Overlay.TextControl.Load(Convert.FromBase64String(Controlador.Linha.Arquivo),
                                                                     Controlador.Linha.Tipo_Stream, Carregar)
            End If

            ' The save button is enabled directly as well as through IsDirty, so it becomes usable
            ' even if the checker raises no DirtyChanged.
            _DChecker.IsDirty = True
            B_Gravar.IsEnabled = True
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Renders the current row's stored file using the same Tipo_Stream branches as
    ''' Trocar_Arquivo_Registro. The last branch differs: it converts Tipo_Stream to
    ''' TXTextControl.BinaryStreamType with Enum.Parse and loads without LoadSettings. Called from
    ''' Loaded and Editar, only for rows whose Ordem is not 0.
    ''' </summary>
    Private Sub Carregar_Documento_Editar()

        TXTextControl_Overlay.TextControl.ResetContents()
        TXTextControl_Overlay.TextControl.Clear()

        TXTextControl_Overlay.TextControl.UpdateLayout()

        If Controlador.Linha.Tipo_Stream = 9999 Then
            Dim ms As IO.MemoryStream = New IO.MemoryStream(Convert.FromBase64String(Controlador.Linha.Arquivo))

            TXTextControl_Overlay.Inserir_Imagem(New TXTextControl.Image(System.Drawing.Image.FromStream(ms)))
        ElseIf Controlador.Linha.Tipo_Stream = 4 Then
            Try
                Classe_Documentos.Gravar_Documento_Disco(Convert.FromBase64String(Controlador.Linha.Arquivo), Ambiente.Sistema.StartUpPath & "\" & Controlador.Linha.Nome_Arquivo)
                TXTextControl_Overlay.TextControl.Load(Ambiente.Sistema.StartUpPath & "\" & Controlador.Linha.Nome_Arquivo, TXTextControl.StreamType.HTMLFormat)

            Catch ex As Exception
                TXTextControl_Overlay.HideForm()
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,,,,,,, B_Novo,
                               Sub()
                                   TXTextControl_Overlay.ShowForm()
                               End Sub, "", TextAlignment.Center, False, True)
            End Try

        ElseIf Controlador.Linha.Tipo_Stream = 16 Then
            TXTextControl_Overlay.TextControl.Load(Convert.FromBase64String(Controlador.Linha.Arquivo), CType(1, TXTextControl.BinaryStreamType))
        Else
            TXTextControl_Overlay.TextControl.Load(Convert.FromBase64String(Controlador.Linha.Arquivo),
                                                             DirectCast([Enum].Parse(GetType(TXTextControl.BinaryStreamType), Controlador.Linha.Tipo_Stream), TXTextControl.BinaryStreamType))
        End If

    End Sub

    ''' <summary>
    ''' Shows the screen without a search screen. The flag is set before Configura(Nothing), so
    ''' Configura takes Janela_Externa as owner and Loaded skips the hosted-only setup. Window
    ''' chrome is reduced to a close button, and viewer and back buttons are hidden.
    ''' </summary>
    Public Sub Exibir_Sem_Tela_Busca(ByVal Container As Grid, ByVal Container_Desabilitar As Grid, ByVal Janela_Externa As Window, ByVal Pesquisar As Boolean, ByVal Menu_Pai As JaltaRioMenu_Principal)

        _Janela_Externa = Janela_Externa
        Abriu_Sem_Tela_Busca = True

        Configura(Nothing)

        ' B_Imprimir_Click reads _Menu_Pai.Item_Anterior, so printing is offered only when a menu
        ' is supplied.
        If Menu_Pai IsNot Nothing Then
            _Menu_Pai = Menu_Pai
        Else
            B_Imprimir.Visibility = Visibility.Collapsed
        End If

        Botoes_Controle_Tela.Mostrar_Chanfro = False
        Botoes_Controle_Tela.Mostra_Fechar = True
        Botoes_Controle_Tela.Mostra_Maximizar_Restaurar = False
        Botoes_Controle_Tela.Mostra_Minimizar = False
        Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False

        B_Visualizar_Documento.Visibility = Visibility.Collapsed

        B_Voltar.Visibility = Windows.Visibility.Collapsed
        Me.MinHeight = 500
        Me.Width = 850
        Me.MinWidth = 850
        Me.Padding = New Thickness(5)

        ' The screen is displayed only when both containers are given. The optional search starts
        ' in the display animation's callback, with a spinner that Pesquisa_Concluida removes.
        ' Novo runs right away, without waiting for the animation.
        If Not Container Is Nothing And Not Container_Desabilitar Is Nothing Then

            Modulo_Animacoes.Exibir_Tela(Me, Container, Container_Desabilitar, True, 200, 0, True, Sub()
                                                                                                       If Pesquisar Then
                                                                                                           _Espera_Circular_Pesquisa = New Espera_Circular
                                                                                                           Modulo_Animacoes.Exibir_Tela(_Espera_Circular_Pesquisa, Tela_Raiz, Tela_Em_Si, True)

                                                                                                           Busca_Lateral.Aumenta_Resultado_Pesquisa()
                                                                                                           Controlador.Pesquisar()
                                                                                                       End If
                                                                                                   End Sub)
            Novo()
        End If

    End Sub

    ''' <summary>
    ''' Runs each time the screen enters the visual tree. When a search screen hosts it, each pass
    ''' re-attaches the overlay and re-renders the saved document. Everything after the Static flag
    ''' runs only once per instance, because a Static local in an instance method is kept per
    ''' object.
    ''' </summary>
    Private Sub Tela_Documentos_Cadastro_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Dim Tela_Viwebox As Viewbox

        If Not Abriu_Sem_Tela_Busca Then

            ' A docked screen lends the overlay its own window. An undocked one uses the host
            ' window that contains the search screen.
            If Tela_Pai.Acoplado Then
                TXTextControl_Overlay.Owner = Localiza_Visual_Parent(Of Window)(Me)
            Else
                TXTextControl_Overlay.Owner = Localiza_Visual_Parent(Of JaltaRioJanela_Host)(Tela_Pai)
            End If

            ' The ViewBox lets the overlay follow the scaling applied to this screen, or none when
            ' the screen is not inside a ViewBox.
            Tela_Viwebox = Localiza_Visual_Parent(Of Viewbox)(Me)

            If Tela_Viwebox IsNot Nothing Then
                TXTextControl_Overlay.ViewBox = Tela_Viwebox
            Else
                TXTextControl_Overlay.ViewBox = Nothing
            End If

            ' Passes 1 while the manager screen is displayed over this one, otherwise 0.
            TXTextControl_Overlay.Reposition(If(_Tela_Gerenciador IsNot Nothing AndAlso Tela_Raiz.Children.Contains(_Tela_Gerenciador),
                1,
                0))

            If Controlador.Linha.Ordem <> 0 Then
                Carregar_Documento_Editar()
            End If
        End If

        Static _loadHandled As Boolean = False

        If _loadHandled Then Exit Sub
        _loadHandled = True

        _DChecker.Start()

        ' Without the corporate license, a notice about the 10-record limit is shown. The overlay
        ' hides once the notice has been displayed and returns when the notice closes.
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            Dim Tela As Tela_Aviso_Temporario_Funcionario

            Tela = New Tela_Aviso_Temporario_Funcionario(
                                                    "Para versão Advanced.",
                                                    "Esta tela está limitada a 10 registros.",
                                                    Classe_Avisos_Temporarios_Funcionarios.Avisos_Funcoes.Busca_Documentos,
                                                    False)

            Modulo_Animacoes.Exibir_Tela(Tela,
                                     Tela_Raiz,
                                     Tela_Em_Si,
                                     True,
                                     300,
                                     0,
                                     True,
                                     Sub()
                                         TXTextControl_Overlay.HideForm()
                                     End Sub,,
                                     True,
                                     Me.B_Voltar)

            AddHandler Tela.Fechou, Sub()
                                        TXTextControl_Overlay.ShowForm()
                                    End Sub
        End If


    End Sub

    ''' <summary>
    ''' Only the manager entry is handled; other menu items do nothing here.
    ''' </summary>
    Private Sub Menu_Opcoes_Documentos_Click(sender As Object, e As RoutedEventArgs)
        Select Case Funcoes.Menus.Retorna_Menu_Clicado(e.OriginalSource)
            Case "MENU_GERENCIADOR"
                Insere_Tela_Documentos_Gerenciador()
        End Select

    End Sub

    ''' <summary>
    ''' Marks the search result as handled by this screen. It closes the spinner only if one was
    ''' opened, that is, for searches started by Exibir_Sem_Tela_Busca, and shows any search
    ''' exception as a dialog.
    ''' </summary>
    Private Sub _Controlador_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles _Controlador.Pesquisa_Concluida

        e.Handled = True

        If Not _Espera_Circular_Pesquisa Is Nothing Then
            Modulo_Animacoes.Ocultar_Tela(_Espera_Circular_Pesquisa, , , , Sub()
                                                                               Texto_Titulo.Focus()
                                                                           End Sub)
            _Espera_Circular_Pesquisa = Nothing
        End If

        If Not e.Exception Is Nothing Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message,,,,,,,,
                            Sub()
                                Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                            End Sub, "", TextAlignment.Center, False, True)
        End If

    End Sub

    ''' <summary>
    ''' Opens the area registration screen over this one. The first Tela_Cadastro_Basicos found
    ''' among Tela_Raiz's children is taken as the screen just opened, and the overlay returns when
    ''' it unloads.
    ''' </summary>
    Private Sub B_Adicionar_Area_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Adicionar_Area.Click
        _DChecker.Forcar_Carregar()

        TXTextControl_Overlay.HideForm()

        Controlador.Detalhe_Documento_Area.Cadastro_Basico(Tela_Raiz, Tela_Em_Si, New UC_Cadastro_Basico_Inativo, "Documentos - Áreas", Origem,
                            50, True, Ambiente.Estilo_Borda_Fundo_Modulos.Cadastro_Basico, 0)

        Dim Tela_Aberta As Tela_Cadastro_Basicos = Aggregate Tela In Tela_Raiz.Children
                                                   Where TypeOf Tela Is Tela_Cadastro_Basicos
                                                   Into FirstOrDefault()

        If Tela_Aberta IsNot Nothing Then
            AddHandler Tela_Aberta.Unloaded, Sub(s As Object, Args As RoutedEventArgs)
                                                 TXTextControl_Overlay.ShowForm()
                                             End Sub
        End If

    End Sub

    ''' <summary>
    ''' Opens the area picker, with the typed text as its starting filter, and restores the overlay
    ''' when the first Tela_Busca_Basicos child unloads.
    ''' </summary>
    Private Sub Area_Busca_Clicou_Lupa(ByVal sender As Object, ByVal e As Clicou_LupaEventArgs) Handles Area_Busca.Clicou_Lupa
        TXTextControl_Overlay.HideForm()

        Controlador.Detalhe_Documento_Area.Selecionar(Tela_Raiz, Tela_Em_Si, "Documentos - Áreas", B_Adicionar_Area, , Area_Busca.Text, , , , , , , , Area_Busca, , ,
                            Ambiente.Estilo_Borda_Fundo_Modulos.Busca_Rapida)

        Dim Tela_Aberta As Tela_Busca_Basicos = Aggregate Tela In Tela_Raiz.Children
                                                Where TypeOf Tela Is Tela_Busca_Basicos
                                                Into FirstOrDefault()

        If Tela_Aberta IsNot Nothing Then
            AddHandler Tela_Aberta.Unloaded, Sub(s As Object, Args As RoutedEventArgs)
                                                 TXTextControl_Overlay.ShowForm()
                                             End Sub
        End If

    End Sub

    ''' <summary>
    ''' Opens a separate, undocked viewer for the current row. This requires _Menu_Pai, and the
    ''' button is hidden in standalone mode.
    ''' </summary>
    Private Sub B_Visualizar_Documento_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Visualizar_Documento.Click
        With New Tela_Visualizar_Documento(Controlador.Linha)
            .Configurar(_Menu_Pai, _Menu_Pai.Item_Anterior, "Visualização de Documentos", True)
            .Desacoplar()
        End With

    End Sub

    ''' <summary>
    ''' Saves the stored Base64 file to a path the user picks, with the record's file name
    ''' suggested. FileMode.Create replaces an existing file. Any failure shows a fixed message
    ''' rather than the exception text.
    ''' </summary>
    Private Sub B_Gravar_Arquivo_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Gerar_Arquivo.Click
        Dim Diag As New Forms.SaveFileDialog
        With Diag
            .FileName = Controlador.Linha.Nome_Arquivo
        End With

        If Diag.ShowDialog() <> System.Windows.Forms.DialogResult.Cancel Then
            If Diag.FileName = String.Empty Then Exit Sub

            Try
                Dim File As New System.IO.FileStream(Diag.FileName, System.IO.FileMode.Create)

                File.Write(Convert.FromBase64String(Controlador.Linha.Arquivo), 0, Convert.FromBase64String(Controlador.Linha.Arquivo).Length)
                File.Flush()
                File.Close()
                TXTextControl_Overlay.HideForm()

                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção",
                                 "Arquivo gerado com sucesso.",,,,,,, B_Novo,
                    Sub()
                        TXTextControl_Overlay.ShowForm()
                    End Sub, "", TextAlignment.Center, False, True)


            Catch ex As Exception
                TXTextControl_Overlay.HideForm()

                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção",
                                 "Não foi possível gerar o arquivo.",,,,,,, B_Gerar_Arquivo,
                                Sub()
                                    TXTextControl_Overlay.ShowForm()
                                End Sub, "", TextAlignment.Center, False, True)
            End Try

        End If
    End Sub

    ''' <summary>
    ''' The overlay is hidden while the pointer is over the options menu so its drop-down is not
    ''' covered, and restored when the pointer leaves.
    ''' </summary>
    Private Sub Menu_MouseEnter(ByVal sender As Object, e As RoutedEventArgs) Handles Menu_Opcoes_Documentos.MouseEnter
        TXTextControl_Overlay.HideForm()
    End Sub

    Private Sub Menu_MouseLeave(ByVal sender As Object, e As RoutedEventArgs) Handles Menu_Opcoes_Documentos.MouseLeave
        TXTextControl_Overlay.ShowForm()
    End Sub

    ''' <summary>
    ''' The save button's enabled state tracks the checker's dirty flag.
    ''' </summary>
    Private Sub _DChecker_DirtyChanged(ByVal sender As System.Windows.DependencyObject, ByVal e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    ''' <summary>
    ''' The key is marked handled up front, and the Else branch undoes that so unlisted keys keep
    ''' routing. F2 saves only when the save button is enabled; focus moves to the button first so
    ''' the field being edited loses focus before saving.
    ''' </summary>
    Private Sub Tela_Documentos_Cadastro_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        e.Handled = True
        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Key.F2
                If B_Gravar.IsEnabled Then
                    B_Gravar.Focus()
                    B_Gravar.Gravar(False)
                End If
            Case Key.F5
                B_Novo_Click()
            Case Key.Escape
                Botoes_Controle_Tela.Fechar()
            Case Key.F11
                B_Voltar_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub

    ''' <summary>
    ''' Runs when the save button asks to save. Setting e.Ocorreu_Erro tells the button the save
    ''' failed. When Validar_Gravacao refuses, no dialog is shown here, since that method reports
    ''' its own messages. Other failures are shown in a dialog that focuses the field at fault.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Dim Erro As String = ""
        Dim Foco As Control = B_Gravar
        Dim Novo As Boolean

        Try
            Dim Doc_Existente As View_Documentos

            ' Evaluated before Gravar_Linha, so both the permission check and the log type reflect
            ' the record as it was before this save.
            Novo = Controlador.Linha.Ordem = 0

            If Not Validar_Gravacao(Novo) Then
                e.Ocorreu_Erro = True
                Exit Sub
            End If

            Controlador.Gravar_Linha()

            If Novo Then
                Grava_Log("Gravou um novo registro, ordem: " & Controlador.Linha.Ordem, Funcoes_Util_Dados.Tipo_Log.Inclusao)
            Else
                Grava_Log("Alterou registro, ordem: " & Controlador.Linha.Ordem, Funcoes_Util_Dados.Tipo_Log.Alterar)
            End If


            ' The saved state becomes the checker's new baseline, which disables the save button
            ' until the next edit.
            _DChecker.Start()

            ' Access lists are written only when at least one entry exists. They are first
            ' re-pointed at the saved Ordem so a newly created record owns them.
            If UC_Permissoes.Controlador_Escritorio_Seguranca.Lista_Seguranca_Funcionarios.Count > 0 _
            Or
            UC_Permissoes.Controlador_Escritorio_Seguranca.Lista_Seguranca_Grupos.Count > 0 Then
                UC_Permissoes.Controlador_Escritorio_Seguranca.Ordem_Pai = Controlador.Linha.Ordem
                UC_Permissoes.Controlador_Escritorio_Seguranca.Atualiza_Grupos()
                UC_Permissoes.Controlador_Escritorio_Seguranca.Atualizar_Funcionarios()
            End If

            ' In standalone mode there is no search screen to refresh. The controller's list is
            ' created on demand and then gets the saved row added, or an existing entry with the
            ' same Ordem updated in place.
            If Abriu_Sem_Tela_Busca Then
                RaiseEvent Gravou_Documento(Controlador.Linha)

                If Controlador.Lista Is Nothing Then
                    Controlador.Inicia_Lista_Nao_Editavel(Of Documentos)()
                End If

                Doc_Existente = Aggregate Documentos As View_Documentos In Controlador.Lista
                                Where Documentos.Ordem = Controlador.Linha.Ordem
                                Into FirstOrDefault()

                If Doc_Existente Is Nothing Then
                    Controlador.Lista.Add(Controlador.Linha)
                Else
                    Transfere_Dados(Controlador.Linha, Doc_Existente)
                End If

            End If

        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            TXTextControl_Overlay.HideForm()

            e.Ocorreu_Erro = True

            Erro = ex.Message

            ' Maps the empty field to the control that should receive focus. A missing document
            ' replaces the exception text with an instruction to add one.
            Select Case ex.Nome_Campo
                Case "Título"
                    Foco = Texto_Titulo
                    Texto_Titulo.Mensagem_Erro = ex.Message
                Case "Documento"
                    Foco = B_Adicionar_Documento
                    Erro = "Adicione um documento antes de gravar."
            End Select

        Catch ex As Exception
            TXTextControl_Overlay.HideForm()

            e.Ocorreu_Erro = True

            Erro = ex.Message

        End Try

        ' A successful save leaves Erro empty, so no dialog appears and the overlay stays visible.
        If Not Erro Is Nothing AndAlso Erro.Length > 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", Erro,,,,,,, Foco,
                           Sub()
                               TXTextControl_Overlay.ShowForm()
                           End Sub, "", TextAlignment.Center, False, True)
        End If
    End Sub

    ''' <summary>
    ''' Closes the permissions panel if it is open, then starts a blank record, asking first when
    ''' there are unsaved edits.
    ''' </summary>
    Private Sub B_Novo_Click() Handles B_Novo.Click
        Mostra_Seguranca(True)
        Novo(True)
    End Sub

    ''' <summary>
    ''' Deletes after a permission check and a confirmation whose default answer is "Não". On
    ''' success, the checker is restarted and the screen resets to a blank record through
    ''' B_Novo_Click.
    ''' </summary>
    Private Sub B_Apagar_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Apagar.Click
        If Not Validar_Apagar() Then Exit Sub

        TXTextControl_Overlay.HideForm()

        Dim _Dialogo_Apagar As New Dialogo(Tela_Raiz,
                                           Tela_Em_Si,
                                           "Apagar",
                                           "Deseja apagar esse registro?",
                                           New String() {"Sim", "Não"},
                                           New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},,
                                           "Não")

        AddHandler _Dialogo_Apagar.Dialogo_Concluido, Sub(d As Dialogo, args As Dialogo_Concluido_EventArgs)

                                                          TXTextControl_Overlay.ShowForm()

                                                          If d.Botao_Selecionado = "Não" Then
                                                              B_Apagar.Focus()
                                                          Else
                                                              Try
                                                                  ' The log text is built before Apagar_Linha, from
                                                                  ' the record as it was before deletion.
                                                                  Dim Nome As String = Controlador.Linha.Ordem & " - " & Controlador.Linha.Titulo
                                                                  Controlador.Apagar_Linha()
                                                                  Grava_Log("Apagou registro: " & Nome, Funcoes_Util_Dados.Tipo_Log.Apagar)
                                                                  _DChecker.Start()
                                                                  B_Novo_Click()
                                                              Catch ex As JaltaRio_Classe_Dados.Excecoes.Falha_Insercao
                                                                  Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,,,,,,, B_Voltar)
                                                              Catch ex As JaltaRio_Classe_Dados.Excecoes.Falha_Exclusao
                                                                  Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Mensagem_Geral,,,,,,, B_Apagar)
                                                              Catch ex As Exception
                                                                  Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,,,,,,, B_Apagar)
                                                              End Try
                                                          End If
                                                      End Sub

    End Sub

    ''' <summary>
    ''' Leaves the screen after confirming discarded edits. Disabling it blocks input while the
    ''' search screen removes it, and the overlay and permissions panel are closed first.
    ''' </summary>
    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then Exit Sub

        IsEnabled = False

        TXTextControl_Overlay.HideForm()

        Mostra_Seguranca(True)

        Tela_Pai.Remove_Tela()
    End Sub


    ''' <summary>
    ''' Hosted: the close goes ahead unless the user keeps unsaved edits. Standalone: after
    ''' confirmation, the close is cancelled and Fechou_Tela is raised instead, leaving removal to
    ''' whoever handles the event. Refusing the discard here simply leaves e.Cancelar untouched.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_Antes_Fechar(ByVal sender As Object, ByVal e As JaltaRioControls.ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        If Not Abriu_Sem_Tela_Busca Then
            e.Cancelar = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?")
            If Not e.Cancelar Then
                TXTextControl_Overlay.HideForm()
            End If
        Else
            If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then
                Exit Sub
            Else
                RaiseEvent Fechou_Tela()

                TXTextControl_Overlay.HideForm()

                e.Cancelar = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' A record that already has file content asks before replacing it, and the answer arrives in
    ''' the WithEvents handler below. An empty record goes straight to the file picker.
    ''' </summary>
    Private Sub B_Adicionar_Documento_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Adicionar_Documento.Click

        _DChecker.Forcar_Carregar()

        If Controlador.Linha.Arquivo <> Nothing AndAlso Controlador.Linha.Arquivo.Trim.Length > 0 Then
            TXTextControl_Overlay.HideForm()

            _Dialogo_Alterar_Arquivo = New Dialogo(Tela_Raiz,
                                                    Tela_Em_Si,
                                                    "Atenção",
                                                    "Este registro já contém uma imagem ou texto e será substituído pelo arquivo selecionado. Deseja realmente trocar o arquivo?",
                                                    New String() {"Sim", "Não"},
                                                    New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},,
                                                    "Não",,,
                                                    B_Adicionar_Documento)
        Else
            Trocar_Arquivo_Registro()
        End If

    End Sub

    ''' <summary>
    ''' Restores the overlay before anything else, since it was hidden for this dialog, and replaces
    ''' the file only when the user did not choose "Não".
    ''' </summary>
    Private Sub _Dialogo_Alterar_Arquivo_Dialogo_Concluido(ByVal Dialogo As Dialogo, ByVal e As S9_Funcoes.Dialogo_Concluido_EventArgs) Handles _Dialogo_Alterar_Arquivo.Dialogo_Concluido
        TXTextControl_Overlay.ShowForm()

        If Dialogo.Botao_Selecionado = "Não" Then
            Exit Sub
        End If

        Trocar_Arquivo_Registro()
    End Sub

    ''' <summary>
    ''' Opens a print preview over the live text control. This requires _Menu_Pai, which is why
    ''' printing is hidden when standalone mode gets no menu.
    ''' </summary>
    Private Sub B_Imprimir_Click(sender As Object, e As RoutedEventArgs) Handles B_Imprimir.Click

        With New Tela_Ver_Impressao(TXTextControl_Overlay.TextControl)
            .Configurar(_Menu_Pai, _Menu_Pai.Item_Anterior, "Visualizador de Impressão", True)
            .Desacoplar()
        End With

    End Sub


    ''' <summary>
    ''' Writes a log entry under the Escritorios module tagged with this screen and the current
    ''' branch, taking the record's Ordem and title at the moment of the call.
    ''' </summary>
    Public Sub Grava_Log(ByVal Descricao As String, ByVal Tipo As Funcoes_Util_Dados.Tipo_Log)
        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Escritorios,
                                      Tela_Enum,
                                      Tipo,
                                      Funcoes_Util_Dados.Nivel_Log.Normal,
                                      Descricao,
                                      Controlador.Linha.Ordem,
                                      0,
                                      Controlador.Linha.Titulo,
                                      Ambiente.Filial_Atual.Instancia.Ordem,
                                      0,
                                      False)
    End Sub

    Private Sub Botao_Seguranca_Click(sender As Object, e As RoutedEventArgs) Handles Botao_Seguranca.Click
        Mostra_Seguranca()
    End Sub

    ''' <summary>
    ''' Slides the permissions panel open or closed. With Somente_Esconder, only closing is done, so
    ''' a closed panel stays closed. The overlay is hidden while the panel is open, and Editar keeps
    ''' it hidden in that state. Each Completed handler removes itself, so repeated toggles never
    ''' stack focus handlers on the shared storyboard resource.
    ''' </summary>
    Private Sub Mostra_Seguranca(Optional ByVal Somente_Esconder As Boolean = False)

        If Not _Menu_Aberto And Somente_Esconder Then Exit Sub

        Dim MyStoryBoard As New Storyboard

        If Not _Menu_Aberto Then
            MyStoryBoard = Me.FindResource("Mostra_Permissoes")

            _Menu_Aberto = True

            TXTextControl_Overlay.HideForm()

            Dim Ao_Mostrar As EventHandler = Nothing
            Ao_Mostrar = Sub(s As Object, a As EventArgs)
                             RemoveHandler MyStoryBoard.Completed, Ao_Mostrar
                             Me.UC_Permissoes.B_Adicionar_Usuario.Focus()
                         End Sub
            AddHandler MyStoryBoard.Completed, Ao_Mostrar

            ' Tag holds the opposite of the open state: False while the panel is shown, True once
            ' it is hidden.
            Botao_Seguranca.Tag = False

        Else
            MyStoryBoard = Me.FindResource("Esconde_Permissoes")

            _Menu_Aberto = False

            TXTextControl_Overlay.ShowForm()

            Dim Ao_Esconder As EventHandler = Nothing
            Ao_Esconder = Sub(s As Object, a As EventArgs)
                              RemoveHandler MyStoryBoard.Completed, Ao_Esconder
                              Me.Texto_Titulo.Focus()
                          End Sub
            AddHandler MyStoryBoard.Completed, Ao_Esconder

            Botao_Seguranca.Tag = True

        End If

        ' The IsEnabled binding is re-read before the animation starts, so the panel's enabled
        ' state matches the state just toggled.
        Grid_Permissoes.GetBindingExpression(UIElement.IsEnabledProperty).UpdateTarget()
        MyStoryBoard.Begin()

    End Sub


    ''' <summary>
    ''' Creates the permissions control on first access and places it in Grid_Permissoes, replacing
    ''' whatever was there. The Static local is kept per screen instance, so each screen gets its
    ''' own control and later reads return the same one.
    ''' </summary>
    Public ReadOnly Property UC_Permissoes As UC_Permissoes(Of View_Documento_Grupos, View_Documento_Funcionarios)
        Get
            Static _permissionsView As UC_Permissoes(Of View_Documento_Grupos, View_Documento_Funcionarios) = Nothing

            If _permissionsView Is Nothing Then
                _permissionsView = New UC_Permissoes(Of View_Documento_Grupos, View_Documento_Funcionarios)(Nothing, Tela_Raiz, Tela_Em_Si)

                Grid_Permissoes.Children.Clear()
                Grid_Permissoes.Children.Add(_permissionsView)
            End If

            Return _permissionsView
        End Get
    End Property

    ''' <summary>
    ''' Overridable save check. The user needs the inclusion right for a new record and the
    ''' alteration right otherwise. Without the corporate license, a new record is refused when the
    ''' table already has more than 9 rows: with 9 rows the tenth is accepted, with 10 it is
    ''' refused.
    ''' </summary>
    Protected Overridable Function Validar_Gravacao(ByVal Novo As Boolean) As Boolean
        If Not Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Cadastro_Documentos", If(Novo, Classe_Segurancas.Tipo_Funcao.Inclusao, Classe_Segurancas.Tipo_Funcao.Alteracao), B_Gravar) Then Return False


        If Novo AndAlso Not Ambiente.Seguranca.Habilita_Corporate Then
            Dim _DbContext As S9DbContext
            Dim Contador As Integer

            _DbContext = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)

            With _DbContext.Set(Of View_Documentos)
                ' Counts every row in the View_Documentos set, not just the rows visible in this
                ' screen's list.
                Contador = Aggregate Entidade In .Select(Function(i) i)
                           Into Count()
            End With

            If Contador > 9 Then
                TXTextControl_Overlay.HideForm()
                Dim Dialogo_Limite = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", "Na versão Advanced está limitado a 10 documentos.",,,,,,, B_Gravar)
                AddHandler Dialogo_Limite.Dialogo_Concluido, Sub()
                                                                 TXTextControl_Overlay.ShowForm()
                                                             End Sub
                Return False
            End If

        End If

        Return True
    End Function

    ''' <summary>
    ''' Overridable delete check that only requires the exclusion right on "Cadastro_Documentos".
    ''' </summary>
    Protected Overridable Function Validar_Apagar() As Boolean
        If Not Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Cadastro_Documentos", Classe_Segurancas.Tipo_Funcao.Exclusao, B_Apagar) Then Return False

        Return True
    End Function
End Class
