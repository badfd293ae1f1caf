' Hosts the document manager screen: a lazily created Classe_Documentos_Manutencao controller
' becomes the DataContext, entry and exit are logged, and buttons and shortcut keys open overlays
' drawn over Tela_Raiz_Gerenciador and Tela_Em_Si_Gerenciador through Modulo_Animacoes. The search
' filter, date-change panel, busy spinner and delete confirmation each get a new instance when
' opened. The search and date-change panels are given this screen as Tela_Pai, while this screen's
' own Tela_Pai must be set by its owner before Back or Escape is used.
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Public Class Tela_Documentos_Gerenciador

    ''' <summary>
    ''' Fixed identifier of this screen, used by every log entry written through Grava_Log and by
    ''' the F1 help lookup.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs
        Get
            Return S9_Ambiente.Enumerador.Tela_Origem_Logs.Gerenciador_Documentos
        End Get
    End Property

    ''' <summary>
    ''' Declared WithEvents so Pesquisa_Concluida is handled below; it is only ever assigned inside
    ''' the Controlador property.
    ''' </summary>
    Private WithEvents _Controlador As Classe_Documentos_Manutencao

    Private _Tela_Pai As DocumentRegistrationScreen

    Public Property Tela_Pai() As DocumentRegistrationScreen
        Get
            Return _Tela_Pai
        End Get
        Set(ByVal value As DocumentRegistrationScreen)
            _Tela_Pai = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the spinner between Insere and Remove; Remove clears it, so each Insere shows a fresh
    ''' instance.
    ''' </summary>
    Dim _Espera_Circular_Pesquisa_Apagar As Espera_Circular

    Private WithEvents _Dialogo_Remover_Automatico As Dialogo

    ' * INICIALIZACAO
    Public Sub New()
        ' Inicializa os componentes da tela.
        InitializeComponent()
        ' Settagem do DataContext da tela em si.
        DataContext = Controlador
    End Sub

    Public Sub Insere_Espera_Circular_Pesquisa()

        _Espera_Circular_Pesquisa_Apagar = New Espera_Circular

        Modulo_Animacoes.Exibir_Tela(_Espera_Circular_Pesquisa_Apagar, Me.Tela_Raiz_Gerenciador, Me.Tela_Em_Si_Gerenciador, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    Public Sub Remove_Espera_Circular_Pesquisa(Optional ByVal Callback As Animacoes.Opacidade_CallBack = Nothing)

        Modulo_Animacoes.Ocultar_Tela(_Espera_Circular_Pesquisa_Apagar, 300, 0, True, Callback, False, Nothing)

        _Espera_Circular_Pesquisa_Apagar = Nothing

    End Sub

    ''' <summary>
    ''' Every log from this screen goes to the Documentos module at low level, with the extra
    ''' numeric fields zeroed and tagged with the current branch's Ordem.
    ''' </summary>
    Private Sub Grava_Log(ByVal Descricao As String, ByVal Funcao As Funcoes_Util_Dados.Tipo_Log)

        Call Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Documentos, Tela_Enum, Funcao, Funcoes_Util_Dados.Nivel_Log.Baixo, Descricao,
                                     0L, 0.0, "", Ambiente.Filial_Atual.Instancia.Ordem, 0, False)

    End Sub

#Region "TELA"

    Private Sub Tela_Documentos_Gerenciador_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' A Static local keeps its value across calls, so the entry log is written only on the
        ' first Loaded even if WPF raises Loaded again when the screen is re-added to the tree.
        Static Ja_Carregado As Boolean = False

        If (Ja_Carregado = True) Then Exit Sub

        Ja_Carregado = True

        Grava_Log(Ex_Enumeradores.Ler_Nome(Tela_Enum), Funcoes_Util_Dados.Tipo_Log.Entrada)

    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        ' Needs Tela_Pai to be set; the exit log is written only after the parent has removed this
        ' screen.
        Tela_Pai.Remove_Tela_Documentos_Gerenciador()

        Call Grava_Log(Ex_Enumeradores.Ler_Nome(Tela_Enum), Funcoes_Util_Dados.Tipo_Log.Saida)

    End Sub

    Private Sub Tela_Documentos_Manutencao_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' The key is assumed consumed, and Case Else undoes this so every other key keeps routing
        ' normally.
        e.Handled = True

        Select Case e.Key
            Case Key.F1

                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

            Case Key.F11

                ' Shortcuts act only while the matching button is enabled, so a disabled button
                ' cannot be reached through the keyboard.
                If (B_Buscar.IsEnabled) Then

                    B_Buscar_Click()

                End If

            Case Key.Escape

                If (B_Voltar.IsEnabled) Then

                    B_Voltar_Click()

                End If

            Case Else
                e.Handled = False
        End Select

    End Sub

#End Region

    Public ReadOnly Property Controlador As Classe_Documentos_Manutencao

        Get
            ' Lazy creation; because the constructor reads this property for DataContext, the
            ' controller exists from construction on.
            If (_Controlador Is Nothing) Then

                _Controlador = New Classe_Documentos_Manutencao

            End If

            Return _Controlador
        End Get

    End Property

    Public ReadOnly Property UC_Apagar As UC_Documentos_Gerenciador_Apagar
        Get

            ' CType throws if the tab holds a control of a different type.
            Return CType(Aba_Apagar.UserControl, UC_Documentos_Gerenciador_Apagar)

        End Get
    End Property

    Public ReadOnly Property UC_Resumo As UC_Documentos_Gerenciador_Resumo
        Get

            Return CType(Aba_Resumo.UserControl, UC_Documentos_Gerenciador_Resumo)

        End Get
    End Property

#Region "FUNCOES DE PESQUISA"

    Private Sub _Controlador_Pesquisa_Concluida(ByVal sender As Object, ByVal e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles _Controlador.Pesquisa_Concluida

        ' Marked handled at once and again when the queued callback runs on the UI dispatcher.
        e.Handled = True

        Dispatcher.BeginInvoke(New UiCallback(Sub()

                                                  e.Handled = True

                                              End Sub))

    End Sub

    Private Sub B_Buscar_Click() Handles B_Buscar.Click

        Insere_Tela_Busca_Manutencao_Documentos()

    End Sub

#End Region

#Region "APAGAR AUTOMATICO"

    Private Sub B_Apagar_Automatico_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Automatico.Click

        _Dialogo_Remover_Automatico = New Dialogo(Me.Tela_Raiz_Gerenciador, Me.Tela_Em_Si_Gerenciador,
                                            "Atenção", "Deseja realmente remover o(s) documento(s) marcado(s)?",
                                            {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing,
                                            B_Apagar_Automatico, False, "", True, False)

    End Sub

    Private Sub _Dialogo_Remover_Automatico_Dialogo_Concluido(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs) Handles _Dialogo_Remover_Automatico.Dialogo_Concluido

        ' Only "Não" cancels; any other selected button goes on to the deletion.
        If (Dialogo.Botao_Selecionado = "Não") Then Exit Sub

        Try

            Call Controlador.Apagar_Marcados_Automatico()

        Catch ex As Exception


            ' A failure during deletion is shown to the user as the exception message instead of
            ' propagating.
            Call S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz_Gerenciador, Me.Tela_Em_Si_Gerenciador,
                                                "Atenção", ex.Message, Nothing, Nothing, True, Nothing, Tamanhos_Dialogo_Modal.Pequeno,, Me.B_Apagar_Automatico, ModoTelaDocumentos:=True)

        End Try

    End Sub

#End Region

#Region "SUBTELAS"

    Private WithEvents _Tela_Busca_Documentos As UC_Documentos_Gerenciador_Filtros_Busca

    Private Sub Insere_Tela_Busca_Manutencao_Documentos()

        ' A new filter panel is built on every click; the callback focuses its Funcionario_Busca
        ' field once the panel is shown.
        _Tela_Busca_Documentos = New UC_Documentos_Gerenciador_Filtros_Busca

        _Tela_Busca_Documentos.Tela_Pai = Me

        Modulo_Animacoes.Exibir_Tela(_Tela_Busca_Documentos, Me.Tela_Raiz_Gerenciador, Me.Tela_Em_Si_Gerenciador, True, 300, 0, True, Sub() Me._Tela_Busca_Documentos.Funcionario_Busca.Focus(), Nothing, True, Nothing)

    End Sub

#End Region


#Region "ALTERAR DATA"

    Private Sub B_Alterar_Data_Click(sender As Object, e As RoutedEventArgs) Handles B_Alterar_Data.Click

        ' The date change works on the rows selected in the Apagar tab's grid, so an empty
        ' selection only shows a notice.
        If (Me.UC_Apagar.DataGrid_Documentos.SelectedItems.Count = 0) Then

            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz_Gerenciador, Me.Tela_Em_Si_Gerenciador, "Atenção", "Selecione ao menos um documento para alterar a data.",
                   TamanhoDialogo:=Tamanhos_Dialogo_Modal.Pequeno, Icone:=Me.B_Alterar_Data, ModoTelaDocumentos:=True)

        Else

            ' Kept in a local variable: the panel receives this screen as Tela_Pai and is not
            ' tracked by a field here.
            Dim _Tela_Data As New UC_Documentos_Gerenciador_Apagar_Trocar_Data

            _Tela_Data.Tela_Pai = Me

            Modulo_Animacoes.Exibir_Tela(_Tela_Data, Me.Tela_Raiz_Gerenciador, Me.Tela_Em_Si_Gerenciador, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        End If

    End Sub

#End Region

End Class
