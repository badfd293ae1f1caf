' Drives a step-by-step setup wizard. Three page controls are swapped in and out of Grid_Host
' according to the controller's Passo_Atual. The controller is also the window's DataContext, so
' the pages bind to it. When the controller raises Atualizar_Aba, the handler animates the
' matching page in, and Carregando blocks both navigation buttons until that animation completes.
' Forward clicks copy the password values into the controller, commit the step, log it, and close
' the window at step 4; validation exceptions become a dialog that focuses the offending field.
#Region "Imports"

Imports S9_Ambiente.Ambiente
Imports S9_Classes
Imports S9_Funcoes.Funcoes
Imports S9_Excecao
Imports S9_Excecao.Excecoes
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Funcoes
Imports S9_Funcoes.Dialogo_Modal

#End Region

Public Class Tela_Configuracao_Expressa

#Region "Declaração Controladores / Telas"

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on
    ''' _Controlador_Configuracao_Expressa_Atualizar_Aba receives its Atualizar_Aba event. The
    ''' property below creates it lazily, and the first access is in the constructor.
    ''' </summary>
    Private WithEvents _Controlador_Configuracao_Expressa As Classe_Configuracao_Expressa
    Public ReadOnly Property Controlador_Configuracao_Expressa As Classe_Configuracao_Expressa
        Get
            If Me._Controlador_Configuracao_Expressa Is Nothing Then
                Me._Controlador_Configuracao_Expressa = New Classe_Configuracao_Expressa
            End If
            Return Me._Controlador_Configuracao_Expressa
        End Get
    End Property

    ''' <summary>
    ''' The three pages are built once with the window and reused across steps, so values typed in a
    ''' page survive moving back and forth.
    ''' </summary>
    Private _Aba1 As New Tela_Configuracao_Expressa_Inicio

    Private _Aba2 As New Tela_Configuracao_Expressa_Tipo_Prod

    Private _Aba3 As New Tela_Configuracao_Expressa_Novo_Func
#End Region

#Region "Declaração Variáveis"

    ''' <summary>
    ''' True while a page transition runs. It is reset by the completion callback passed to
    ''' Exibir_Tela, or directly when no page is shown.
    ''' </summary>
    Private Carregando As Boolean

#End Region

#Region "Métodos Construtores"

#End Region

#Region "Sub New"

    Public Sub New()

        InitializeComponent()

        ' DataContext is set first, then the step handler is called by hand, because no
        ' Atualizar_Aba event has fired yet to show the starting page.
        Me.DataContext = Me.Controlador_Configuracao_Expressa
        Me._Controlador_Configuracao_Expressa_Atualizar_Aba()
    End Sub
#End Region

#Region "Métodos de Inicialização da Tela"

#End Region

#Region "Métodos Destrutores"

#End Region

#Region "Métodos Click"

    ''' <summary>
    ''' Serves both Concluir and Prosseguir. _Controle defaults to Button_Prosseguir, so the error
    ''' dialog returns focus there unless a catch block names a specific field.
    ''' </summary>
    Private Sub Button_Prosseguir_Click(sender As Object, e As RoutedEventArgs) Handles Button_Concluir.Click, Button_Prosseguir.Click
        Dim _Mensagem As String = ""
        Dim _Controle As Control = Me.Button_Prosseguir

        If Carregando Then Exit Sub
        Try
            If Me.Controlador_Configuracao_Expressa.Passo_Atual = 3 Then
                ' PasswordBox.Password cannot be bound in WPF, so each password is copied into the
                ' controller by hand, and only when the controller holds none yet.
                If String.IsNullOrWhiteSpace(Me.Controlador_Configuracao_Expressa.Senha_Funcionario1) Then Me.Controlador_Configuracao_Expressa.Senha_Funcionario1 = Me._Aba3.Nova_Senha.Password
                If String.IsNullOrWhiteSpace(Me.Controlador_Configuracao_Expressa.Senha_Novamente_Funcionario1) Then Me.Controlador_Configuracao_Expressa.Senha_Novamente_Funcionario1 = Me._Aba3.Confirmar_Senha.Password
                If Me.Controlador_Configuracao_Expressa.Habilitar_Emitir_Documentos_Fiscais = False Then
                    Dim mens = "Atenção"
                    Dim corpo = "A opção 'Utilizar sistema para Emissão de Documentos Fiscais' não esta marcada, caso no futuro essa opção seja marcada as movimentações geradas anterior a mudança poderão ter erros. Deseja continuar?"
                    Dim resposta = Mostrar(mens, corpo, Me._Aba2.Habilitar_Modulos_Fiscais, New String(1) {"Sim", "Não"}, New String(1) {"Estilo_Botao_Apagar", "Estilo_Botao_Buscar"}, False, "Não", Tamanhos_Dialogo_Modal.Media)
                    ' Answering "Não" steps back to the step 2 page and focuses the unchecked
                    ' option instead of committing step 3.
                    If resposta = "Não" Then
                        Me.Controlador_Configuracao_Expressa.Voltar_Passo()
                        Me._Aba2.Habilitar_Modulos_Fiscais.Focus()
                        Exit Sub
                    End If
                End If
            End If

            Me.Controlador_Configuracao_Expressa.Efetivar_Configuracao_Expressa()

            ' Reaching step 4 means the last step was committed; the window closes, but the log
            ' call below still runs.
            If Me.Controlador_Configuracao_Expressa.Passo_Atual = 4 Then Me.Fechar()

            S9_Utilitarios_Dados.Funcoes_Util_Dados.Gravar_Log(S9_Utilitarios_Dados.Funcoes_Util_Dados.Modulo_Log.Geral, S9_Ambiente.Enumerador.Tela_Origem_Logs.Configuração_Expressa,
                                                   S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log.Inclusao, S9_Utilitarios_Dados.Funcoes_Util_Dados.Nivel_Log.Normal,
                                                   "Configuração Expressa passo " & CU_32(Me.Controlador_Configuracao_Expressa.Passo_Atual),
                                                   0, 0, "", S9_Ambiente.Ambiente.Filial_Atual.Instancia.Ordem)

        Catch exC As Excecoes.Validacao.Campo_Incorreto
            ' Campo_Incorreto is always tied to the password confirmation field here, whichever
            ' field raised it.
            _Mensagem = exC.Message
            _Controle = Me._Aba3.Confirmar_Senha

        Catch exM As Excecoes.Validacao.Campo_Obrigatorio_Branco
            _Mensagem = exM.Message
            ' Field names are matched literally; an unlisted name keeps focus on Button_Prosseguir
            ' and sets no inline error message.
            Select Case exM.Nome_Campo
                Case "Nome do Funcionário 1"
                    _Controle = Me._Aba3.Nome_Funcionario1
                    Me._Aba3.Nome_Funcionario1.Mensagem_Erro = exM.Message

                Case "Nova Senha"
                    _Controle = Me._Aba3.Nova_Senha

                Case "Regime Tributário"
                    _Controle = Me._Aba2.Cod_reg_tributario
                    Me._Aba2.Cod_reg_tributario.Mensagem_Erro = exM.Message
            End Select

        Catch ex As Exception
            _Mensagem = ex.Message

        End Try

        ' An empty message means the step succeeded, so no dialog appears.
        If Not String.IsNullOrWhiteSpace(_Mensagem) Then Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", _Mensagem, , , , , Tamanhos_Dialogo_Modal.Pequena,, _Controle)

    End Sub

    Private Sub Button_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles Button_Voltar.Click
        If Carregando Then Exit Sub
        Me.Controlador_Configuracao_Expressa.Voltar_Passo()
    End Sub

#End Region

#Region "Métodos Controlador"

    ''' <summary>
    ''' Shows the page for the current step. Each case hides the pages that could be on screen when
    ''' arriving from either direction; for example, step 2 hides page 1 (forward) and page 3
    ''' (backward).
    ''' </summary>
    Private Sub _Controlador_Configuracao_Expressa_Atualizar_Aba() Handles _Controlador_Configuracao_Expressa.Atualizar_Aba
        If Carregando Then Exit Sub
        Carregando = True
        Select Case Me.Controlador_Configuracao_Expressa.Passo_Atual
            Case 1
                Ocultar_Tela(Me._Aba2,,,,,, Me.Grid_Host)
                Exibir_Tela(Me._Aba1, Me.Grid_Host,,, 200,,, Sub() Carregando = False)
            Case 2
                Ocultar_Tela(Me._Aba1,,,,,, Me.Grid_Host)
                Ocultar_Tela(Me._Aba3,,,,,, Me.Grid_Host)
                S9_Funcoes.Funcoes.Limpa_Mensagens_Erro(Me._Aba2)
                Exibir_Tela(Me._Aba2, Me.Grid_Host,,, 200,,, Sub() Carregando = False)
            Case 3
                ' When this check passes, the step 3 page is skipped. Carregando is cleared first
                ' because the click handler exits while it is True; the forward action then
                ' commits step 3 at once.
                If Me.Controlador_Configuracao_Expressa.Verifica_Funcionario_Fiscal_Existe() Then
                    Carregando = False
                    Me.Button_Prosseguir_Click(Nothing, Nothing)
                    Exit Sub
                End If
                Ocultar_Tela(Me._Aba2,,,,,, Me.Grid_Host)

                S9_Funcoes.Funcoes.Limpa_Mensagens_Erro(Me._Aba3)

                Exibir_Tela(Me._Aba3, Me.Grid_Host,,, 200,,, Sub()
                                                                 Carregando = False
                                                                 Me._Aba3.Nome_Funcionario1.Focus()
                                                             End Sub)

            ' Any other step shows no page, so the flag is cleared here; otherwise both buttons
            ' would stay blocked.
            Case Else
                Carregando = False
        End Select

    End Sub

#End Region

#Region "Métodos Auxiliares"
    ''' <summary>
    ''' When going back becomes disabled, focus moves to Prosseguir so it does not stay on a
    ''' disabled button.
    ''' </summary>
    Private Sub Button_Voltar_IsEnabledChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Button_Voltar.IsEnabledChanged
        If Not Me.Button_Voltar.IsEnabled Then
            Me.Button_Prosseguir.Focus()
        End If
    End Sub
#End Region

End Class
