' Queries the operating status of the fiscal document web service for either NF-e or NFC-e, chosen
' by the document kind given to the constructor. The constructor builds a
' Classe_NFe_Consulta_Situacao_Servico controller for that kind and makes it the DataContext, so
' the screen's bindings show its results. The consult button or F2 runs Carrega_Dados, which calls
' the controller on a background thread and logs before and after the call. Errors are sent back
' to the UI thread as a dialog.
Imports S9_Classes
Imports S9_Ambiente
Imports System.Windows.Controls
Imports S9_Funcoes
Imports JaltaRioControls
Imports System.Windows
Imports S9_Utilitarios_Dados
Imports System.Windows.Input
Imports S9_Classe_Dados.Util.Log
Imports Enum_Modulo = S9_Classe_Dados.Util.Log.[Enum].Modulo
Imports Enum_Telas = S9_Classe_Dados.Util.Log.[Enum].Telas
Imports Enum_Acao_Intermediario = S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO

Public Class Tela_NFe_Consulta_Situacao_Servico
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region "Instancias"


    ''' <summary>
    ''' Starts as the NF-e identity; the constructor overwrites the backing field for NFC-e. Help
    ''' (F1) and Grava_Log both use this value.
    ''' </summary>
    ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.NFE_Consulta_Situacao_Servico

    Private WithEvents _Controlador As Classe_NFe_Consulta_Situacao_Servico

    Property Controlador As Classe_NFe_Consulta_Situacao_Servico
        Get
            Return _Controlador
        End Get
        Set(value As Classe_NFe_Consulta_Situacao_Servico)
            _Controlador = value
        End Set
    End Property


    Dim _Identificacao_Documento As Enumerador.Movimento.Identificacao_Documento

#End Region

#Region "Construtores"

    Public Sub New(Identificacao_Documento As Enumerador.Movimento.Identificacao_Documento)
        InitializeComponent()
        _Identificacao_Documento = Identificacao_Documento
        ' The enum is compared with the literal 1. When they match, the title and log identity
        ' switch to NFC-e and the icon is hidden (Visibility value 2 is Collapsed).
        If Identificacao_Documento = 1 Then

            _Tela_Enum = Enumerador.Tela_Origem_Logs.NFce_Consulta_Situacao_Servico
            Titulo.Text = "NFC-e - Consulta Situação do Serviço"
            Icone_Corporate.Visibility = 2
        End If
        ' The controller is created only after the document kind is known, and it is passed that
        ' kind so it queries the matching service.
        Me.Controlador = New Classe_NFe_Consulta_Situacao_Servico(Identificacao_Documento)
        Me.DataContext = Me.Controlador

    End Sub

#End Region

#Region "Metodos da tela"



    Private Sub Tela_NFe_Consulta_Situacao_Servico_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The static flag keeps its value between Loaded events, which WPF raises again whenever
        ' the screen is re-added to the visual tree. This way the initial focus is set only once.
        Static jaCarregado As Boolean = False

        If jaCarregado Then Exit Sub
        jaCarregado = True


        B_Consultar.Focus()


    End Sub

    Public Sub Exibir_Dialogo(Titulo As String, Mensagem As String)
        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, Titulo, Mensagem, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno_2linhas, Nothing, B_Consultar, Nothing, "", TextAlignment.Center)
    End Sub
#End Region

#Region "Manipulação da tela"
    Private Sub Tela_NFe_Consulta_Situacao_Servico_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Every key is marked handled up front; Case Else clears the flag so keys not listed keep
        ' routing normally.
        e.Handled = True
        Select Case e.Key
            Case Key.F1
                S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Key.F2
                ' The shortcut checks the button's enabled state, so F2 cannot start a query the
                ' button itself would not allow.
                If B_Consultar.IsEnabled _
                  Then B_Consultar_Click(sender, e)
            Case Key.Escape
                If Botoes_Controle_Tela.IsEnabled _
                    Then Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub B_Consultar_Click(sender As Object, e As RoutedEventArgs) Handles B_Consultar.Click
        ' Carrega_Dados is an Async Sub, so failures inside its background work are handled by its
        ' own Try, not by this one.
        Try

            Carrega_Dados()
        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message)
        End Try

    End Sub
    Public Async Sub Carrega_Dados()


        ' The service query runs on a thread-pool thread so the screen stays responsive while
        ' waiting for the response.
        Await Task.Run(Sub(
                          )

                          Try
                              ' The log screen is NF-e when the document kind is NFE and NFC-e for
                              ' any other kind.
                              Log.Escrever(Enum_Modulo.NFE, If(_Identificacao_Documento = Enumerador.Movimento.Identificacao_Documento.NFE, Enum_Telas.NFE_Consulta_Situacao_Servico, Enum_Telas.NFCE_Consulta_Situacao_Servico), Enum_Acao_Intermediario.Nenhum, "Consultou a situação do serviço.")


                              Controlador.Consulta_Status_Servico()
                              ' The result is logged only when the controller returned a response.
                              ' The entry joins cStat, xMotivo, environment, state and average
                              ' time with " - ".
                              If Controlador IsNot Nothing AndAlso Controlador.retConsStatServ IsNot Nothing Then

                                  Log.Escrever(Enum_Modulo.NFE, If(_Identificacao_Documento = Enumerador.Movimento.Identificacao_Documento.NFE, Enum_Telas.NFE_Consulta_Situacao_Servico, Enum_Telas.NFCE_Consulta_Situacao_Servico), Enum_Acao_Intermediario.Nenhum, "Situação do serviço: " & Controlador.retConsStatServ.cStat & " - " & Controlador.retConsStatServ.xMotivo & " - " & Controlador.xAmb & " - " & Controlador.xUF & " - Tempo Médio: " & Controlador.retConsStatServ.tMed)
                              End If

                              Grava_Log("NFe Consulta realizada", Funcoes_Util_Dados.Tipo_Log.Consulta)
                          Catch ex As Exception
                              Log.Escrever(Enum_Modulo.NFE, If(_Identificacao_Documento = Enumerador.Movimento.Identificacao_Documento.NFE, Enum_Telas.NFE_Consulta_Situacao_Servico, Enum_Telas.NFCE_Consulta_Situacao_Servico), Enum_Acao_Intermediario.Nenhum, "Erro ao consultar a situação do serviço.")

                              ' The dialog touches UI controls, so it must run through the
                              ' Dispatcher instead of on the worker thread.
                              Me.Dispatcher.BeginInvoke(New UiCallback(Sub() Exibir_Dialogo("Atenção", ex.Message)))
                          End Try
                      End Sub)
    End Sub

    Private Sub B_Ver_XML_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles B_Ver_XML.Click
        Try
            Dim tela As New Tela_Ver_XML(B_Ver_XML)
            Modulo_Animacoes.Exibir_Tela(tela, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message)
        End Try
    End Sub

    Public Sub Grava_Log(Descricao As String, Tipo As S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log)
        ' The entry is written under the Movimentos module and the current branch's Ordem, with
        ' zero in the unused numeric arguments.
        S9_Utilitarios_Dados.Funcoes_Util_Dados.Gravar_Log(S9_Utilitarios_Dados.Funcoes_Util_Dados.Modulo_Log.Movimentos, Tela_Enum, Tipo, 0, Descricao, 0L, 0D, "", S9_Ambiente.Ambiente.Filial_Atual.Instancia.Ordem, 0, False)
    End Sub
#End Region


End Class
