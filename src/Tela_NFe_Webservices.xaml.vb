' A dockable WPF screen for editing the web service addresses of either NFe or NFCe documents,
' chosen by the identifier given to the constructor. The constructor builds a
' Classe_NFe_WebServices controller for the branch's emission type, binds it as DataContext, shows
' the fields for that document kind and starts a DirtyChecker over Conteudo. Saving calls
' Gravar_Lista, refreshes the matching environment web service settings and writes two log
' entries. The controller's Gravar_Lista_Concluido event restarts dirty tracking on success, and
' closing asks for confirmation while edits are unsaved.
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Movimento
Imports S9_Funcoes

Public Class Tela_NFe_WebServices
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region " COMPONENTES "
    ''' <summary>
    ''' Starts as NF_Entrada; the constructor overwrites the backing field _Tela_Enum for NFCe, so
    ''' help (F1), Grava_Log and the log screen choice all follow the document kind.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As Tela_Origem_Logs = Tela_Origem_Logs.NF_Entrada
    ''' <summary>
    ''' Its DirtyChanged event is the only place shown that sets B_Gravar.IsEnabled.
    ''' </summary>
    Private WithEvents _DChecker As S9_DirtyChecker.DirtyChecker
    Private WithEvents _Espera_Pesquisa As S9_Funcoes.Espera_Circular
    ''' <summary>
    ''' Declared WithEvents so the Gravar_Lista_Concluido handler below is attached.
    ''' </summary>
    Private WithEvents _Controlador As S9_Classes.Classe_NFe_WebServices


    ''' <summary>
    ''' Chooses the NFe or NFCe branch both in the constructor and when saving.
    ''' </summary>
    Private _Identificacao_Documento As Enumerador.Movimento.Identificacao_Documento

    Public ReadOnly Property Controlador As S9_Classes.Classe_NFe_WebServices
        Get
            Return _Controlador
        End Get
    End Property
#End Region

#Region " CONSTRUTOR "
    Public Sub New(ByVal Identificacao_Documento As Identificacao_Documento)
        Me.InitializeComponent()
        Me._DChecker = New S9_DirtyChecker.DirtyChecker
        ' The container must be set before Start so the checker knows which controls to watch.
        Me._DChecker.Container = Conteudo
        _Identificacao_Documento = Identificacao_Documento

        ' Any value other than NFe falls into the NFCe branch.
        If _Identificacao_Documento = Identificacao_Documento.NFe Then
            _Controlador = New S9_Classes.Classe_NFe_WebServices(Ambiente.Filial_Atual.Instancia.NFe_Tipo_Emissao, _Identificacao_Documento)

            Texto_Consulta_Destinados.Visibility = Windows.Visibility.Visible
            Consulta_Destinados.Visibility = Windows.Visibility.Visible
            Texto_Download_NFe.Visibility = Windows.Visibility.Visible
            Download_NFe.Visibility = Windows.Visibility.Visible

            Texto_QRCode.Visibility = Windows.Visibility.Hidden
            QRCode.Visibility = Windows.Visibility.Hidden
            Texto_Consulta_Chave_Acesso.Visibility = Windows.Visibility.Hidden
            Consulta_Chave_Acesso.Visibility = Windows.Visibility.Hidden
        Else
            ' Assigns the backing field, since the property itself is ReadOnly.
            _Tela_Enum = Tela_Origem_Logs.NFCe_WebServices
            Titulo.Text = "NFCe - Endereço WebServices"
            _Controlador = New S9_Classes.Classe_NFe_WebServices(Ambiente.Filial_Atual.Instancia.NFCe_Tipo_Emissao, _Identificacao_Documento)

            Texto_Consulta_Destinados.Visibility = Windows.Visibility.Hidden
            Consulta_Destinados.Visibility = Windows.Visibility.Hidden
            Texto_Download_NFe.Visibility = Windows.Visibility.Hidden
            Download_NFe.Visibility = Windows.Visibility.Hidden


            Texto_QRCode.Visibility = Windows.Visibility.Visible
            QRCode.Visibility = Windows.Visibility.Visible
            Texto_Consulta_Chave_Acesso.Visibility = Windows.Visibility.Visible
            Consulta_Chave_Acesso.Visibility = Windows.Visibility.Visible
            Icone_Corporate.Visibility = Windows.Visibility.Hidden
        End If

        ' Set after _Controlador exists so bindings resolve against the controller for the chosen
        ' document kind.
        Me.DataContext = Controlador

        '' Inicia o DirtyCheck
        Me._DChecker.Start()
    End Sub
#End Region

#Region " ROTINAS DE TELA "
    Private Sub _DChecker_DirtyChanged(sender As System.Windows.DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        Me.B_Gravar.IsEnabled = e.Dirty
    End Sub

#Region "BOTOES DE CONTROLE DE TELAS"
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        ' Takes focus away from whatever field is being edited before the save runs.
        Me.B_Gravar.Focus()

        Dim Erro As String = ""

        Dim Flag_Origem As Object = Me.B_Gravar

        Try
            ' If this or the environment update throws, the remaining steps and both log writes
            ' are skipped and the message is shown instead.
            Me.Controlador.Gravar_Lista()

            If _Identificacao_Documento = Identificacao_Documento.NFe Then
                Controlador.Atualiza_Ambiente_WebServices()
            Else
                Controlador.Atualiza_Ambiente_WebServices_NFCe()
            End If

            '' 'LOG
            Dim Desc As String
            Desc = "Gravou os endereços dos Webservices"

            ' Picks Tela_NFCe_WebServices for NFCe and Tela_Filial otherwise.
            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Sistema, If(_Tela_Enum = Tela_Origem_Logs.NFCe_WebServices, S9_Classe_Dados.Util.Log.Enum.Telas.Tela_NFCe_WebServices, S9_Classe_Dados.Util.Log.Enum.Telas.Tela_Filial), S9_Classe_Dados.Util.Log.Enum.Acao.Acao_INTERMEDIARIO, Desc)
            Grava_Log("NFe WebServices envidada", S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log.Inclusao)
        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Button:=Flag_Origem)
        End Try

    End Sub
#End Region

#Region "BOTOES NA TELA DE CONTROLE"
    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As JaltaRioControls.ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        Me.B_Gravar.Focus()
        ' Cancels the close when there are unsaved edits and the user declines to discard them.
        e.Cancelar = Not Me._DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)
    End Sub
#End Region

    Private Sub Tela_NFe_WebServices_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Marks every key handled up front; Case Else clears it so unlisted keys keep routing.
        e.Handled = True

        Select Case e.Key
            Case Key.F1 'Ajuda
                S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)

            Case Key.F2 'Gravar
                ' F2 saves only while the button is enabled, which the dirty checker ties to
                ' having changes.
                If Me.B_Gravar.IsEnabled Then
                    Me.B_Gravar.Gravar(False)
                End If

            Case Key.Escape
                If Me.Botoes_Controle_Tela.IsEnabled Then
                    Me.Botoes_Controle_Tela.Fechar()
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Tela_NFe_Webservices_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method keeps its value per instance, so focus is set only
        ' on the first Loaded, even if the event fires again.
        Static Done As Boolean = False
        If Done Then Exit Sub
        Done = True
        Call Me.Consulta_NFe.Focus()
    End Sub
#End Region

#Region " ROTINAS DE APOIO "
    ''' <summary>
    ''' Returns True when nothing is dirty or the user answers anything other than "Não"; False only
    ''' for an explicit "Não".
    ''' </summary>
    Private Function Sair_Sem_Gravar() As Boolean
        If Me._DChecker.Verifica_DirtyCheck(False).Dirty Then
            Dim Resultado As String = S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "Existem alterações não gravadas. Deseja sair assim mesmo?", Nothing, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não")

            If Resultado = "Não" Then
                Return False
            End If
        End If

        Return True
    End Function

    Private Sub _Controlador_Gravar_Lista_Concluido(sender As Object, Erro As Exception, Quantidade_Alteracoes As Integer) Handles _Controlador.Gravar_Lista_Concluido
        ' The work is queued on the UI dispatcher so dialog and checker calls run on the UI thread
        ' whatever thread raises the event.
        Me.Dispatcher.BeginInvoke(
                Sub()
                    If Erro IsNot Nothing Then
                        S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", Erro.Message, Button:=Me.B_Gravar)
                    Else
                        ' Restarting the checker makes the saved values the new baseline, which
                        ' turns B_Gravar off again.
                        Me._DChecker.Start()
                    End If
                End Sub)
    End Sub

    Public Sub Grava_Log(ByVal Descricao As String, _
                         ByVal Tipo As S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log)

        ' Logs under the Geral module at Alto level, tagged with the current branch's Ordem and
        ' this screen's Tela_Enum.
        S9_Utilitarios_Dados.Funcoes_Util_Dados.Gravar_Log(S9_Utilitarios_Dados.Funcoes_Util_Dados.Modulo_Log.Geral,
                                                           Me.Tela_Enum,
                                                           Tipo,
                                                           S9_Utilitarios_Dados.Funcoes_Util_Dados.Nivel_Log.Alto,
                                                           Descricao,
                                                           0,
                                                           0,
                                                           "",
                                                           Ambiente.Filial_Atual.Instancia.Ordem,
                                                           0,
                                                           False)
    End Sub
#End Region

End Class
