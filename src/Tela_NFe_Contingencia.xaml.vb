' A WPF dockable screen that switches NF-e emission to a chosen contingency mode, recording a
' justification. The constructor builds the controller, writes the mode code into its row, binds
' the screen to it, and maps the mode to a display name and a log screen. Confirming, by button or
' F2, saves the row through the controller and writes a log entry. When detailed logging is on, it
' also writes a before/after field comparison. On success a dialog announces the mode and closes
' the screen when dismissed; on failure the error is shown and confirming can be retried.
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Movimento.NFe
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Public Class Tela_NFe_Contingencia

    Inherits JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Propriedades específicas desta tela
    ''' </summary>
    Public Shadows ReadOnly Property Tela_Enum As Tela_Origem_Logs
        Get
            ' Used as the origin for F1 help and for the detailed log; the summary log entry uses
            ' _Tela instead.
            Return Tela_Origem_Logs.NFe_Contingencia
        End Get
    End Property

    ''' <summary>
    ''' Controlador. Presta serviços de funções (salvar, editar, excluir...)
    ''' </summary>
    Public Shadows WithEvents Controlador As Classe_NFe_Contingencia

    Private _Ocorreu_Erro As Boolean = False

    ''' <summary>
    ''' Set in the constructor and reused in both the log text and the success dialog.
    ''' </summary>
    Private _Tipo_Contingencia_Nome As String
    ''' <summary>
    ''' Left at the enum's default value for Normal emission, since that case assigns none.
    ''' </summary>
    Private _Tela As S9_Classe_Dados.Util.Log.Enum.Telas

    Public Shadows Sub Exibir_Dialogo(Titulo As String, Mensagem As String, Optional Retorno_Foco As UIElement = Nothing, Optional Dialogo_Erro As Boolean = False)

        ' The callback moves keyboard focus to the next element only when no return-focus target
        ' was given.
        S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, Titulo, Mensagem,,,, "",,, Retorno_Foco, Sub() If Retorno_Foco Is Nothing Then MoveFocus(New System.Windows.Input.TraversalRequest(FocusNavigationDirection.Next)), , , Dialogo_Erro)

    End Sub

    Public Sub New(Tipo_Contingencia As NFe_Tipo_Emissao, Identificacao_Documento As Enumerador.Movimento.Identificacao_Documento)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Must exist before the next two lines, which write into its row and bind the screen to
        ' it.
        Me.Controlador = New Classe_NFe_Contingencia(Identificacao_Documento)

        ' The enum's code, as an integer, is what gets saved and later compared as
        ' "Tipo_Contingencia" in the detailed log.
        Me.Controlador.Linha.Tipo_Contingencia = CInt(Ler_Codigo(Tipo_Contingencia))

        Me.DataContext = Me.Controlador

        ' A mode not listed here leaves the name as Nothing, so log and dialog texts would contain
        ' an empty name.
        Select Case Tipo_Contingencia
            Case NFe_Tipo_Emissao.Normal
                _Tipo_Contingencia_Nome = "Emissão Normal"
            Case NFe_Tipo_Emissao.SVC_RS
                _Tipo_Contingencia_Nome = "Contingência SVC-RS (Sefaz Virtual RS)"
                _Tela = S9_Classe_Dados.Util.Log.Enum.Telas.ContingenciaSVC
            Case NFe_Tipo_Emissao.SVC_AN
                _Tipo_Contingencia_Nome = "Contingência SVC-AN (Sefaz Virtual Nacional)"
                _Tela = S9_Classe_Dados.Util.Log.Enum.Telas.ContingenciaSVCN
            Case NFe_Tipo_Emissao.ContingenciaOfflineNFCe
                _Tipo_Contingencia_Nome = "Contingência offline da NFC-e"
                _Tela = S9_Classe_Dados.Util.Log.Enum.Telas.ContingenciaOffline
            Case NFe_Tipo_Emissao.Contingencia_FormularioSeguranca
                _Tipo_Contingencia_Nome = "Contingência FS-DA (Formulário de Segurança)"
                _Tela = S9_Classe_Dados.Util.Log.Enum.Telas.ContingenciaFS
        End Select

    End Sub

    Private Sub Tela_NFe_Contingencia_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front; Case Else undoes this so other keys keep routing normally.
        e.Handled = True

        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)

            Case Key.F2

                'Salvar
                If Me.B_Confirmar.IsEnabled = True Then
                    Me.B_Confirmar.Focus()
                    ' Calls the click handler directly, and only while the button is enabled, so
                    ' F2 cannot start a second save while one is running.
                    B_Confirmar_Click(sender, e)
                End If

            Case Key.Escape

                If Botoes_Controle_Tela.IsEnabled = True Then
                    Botoes_Controle_Tela.Fechar()
                End If

            Case Else
                e.Handled = False

        End Select
    End Sub

    Private Sub B_Confirmar_Click(sender As Object, e As RoutedEventArgs) Handles B_Confirmar.Click

        Try

            Dim Gravar_Log_Detalhado As Boolean = Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado

            Dim Log_Detalhado_Pre As New Funcoes_Util_Dados.Log_Detalhado()

            If Gravar_Log_Detalhado Then
                ' Snapshots the row's current values before Gravar_Linha, so the later comparison
                ' has pre-save values to diff against.
                Log_Detalhado_Pre.Registrar_Valores_Antigos(Of S9_Classe_Dados.NFe_Contingencia)(Me.Controlador.Linha, Me.Controlador.Contexto_Linha.ChangeTracker)
            End If

            ' Stays disabled on success because the screen closes afterwards; only the Catch
            ' re-enables it.
            Me.B_Confirmar.IsEnabled = False

            Call Controlador.Gravar_Linha()

            ' For SVC-AN with justification "X" this yields "Ativou a Contingência SVC-AN (Sefaz
            ' Virtual Nacional). Justificativa: X.".
            Dim Texto_Log As String = "Ativou a " & Me._Tipo_Contingencia_Nome & ". Justificativa: " & Me.Controlador.Linha.Justificativa & "."

            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Movimento, Me._Tela, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.ContingenciaAlterada, Texto_Log)

            If Gravar_Log_Detalhado Then

                Dim Lista_Campos_Comparar As New List(Of Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log)

                ' Nome_Campo_Comparar values must match the row's property names;
                ' Nome_Campo_Apresentar is the label shown in the log.
                Lista_Campos_Comparar.Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Data", .Nome_Campo_Apresentar = "Data"})
                Lista_Campos_Comparar.Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Tipo_Contingencia", .Nome_Campo_Apresentar = "Tipo de Contingência"})
                Lista_Campos_Comparar.Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Justificativa", .Nome_Campo_Apresentar = "Justificativa"})

                Log_Detalhado_Pre.Gravar_Log_Detalhado(Funcoes_Util_Dados.Modulo_Log.Movimento, Me.Tela_Enum, Lista_Campos_Comparar, " Registro " & Me.Controlador.Linha.Ordem)

            End If

        Catch ex As Exception

            Exibir_Dialogo("Atenção", ex.Message, Nothing, False)

            Me.B_Confirmar.IsEnabled = True

            ' Leaves before the success dialog, keeping the screen open for correction.
            Exit Sub

        End Try


        ' Reached only when saving and logging all succeeded.
        Dim Dialogo_Mensagem As New S9_Funcoes.Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", "O tipo '" & Me._Tipo_Contingencia_Nome & "' foi habilitado.", {"Ok"}, {"Estilo_Botao_Busca"}, False, "Ok",,,,, "", True)
        AddHandler Dialogo_Mensagem.Dialogo_Concluido, AddressOf Me.Quando_Dialogo_Concluido

    End Sub

    Private Sub Quando_Dialogo_Concluido(Dialogo_Mensagem As Dialogo, Parametros As Dialogo_Concluido_EventArgs)

        ' The screen closes only after the user acknowledges the message.
        Botoes_Controle_Tela.Fechar()

    End Sub

    Private Sub Tela_NFe_Contingencia_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' A Static local keeps its value across later Loaded events, so the initial focus is
        ' applied only on the first load.
        Static Jah_Carregou As Boolean = False

        If Jah_Carregou = True Then

            Exit Sub

        Else

            Jah_Carregou = True

        End If

        'Muda o foco para o primeiro TextBox.
        Call Me.Text_Justificativa.Focus()

    End Sub


End Class
