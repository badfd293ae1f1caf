' Code-behind for a WPF screen that edits the SAT network configuration: interface type, LAN
' addressing, DNS and proxy. The screen binds to a single controller through its DataContext. The
' three PasswordBox controls are copied to and from the controller's config by hand, because WPF
' cannot bind PasswordBox.Password. Loading fills those boxes after Carregar_Dados. Sending copies
' them back before Enviar_Dados and turns a required-field exception into an inline message on the
' matching control. The combo handlers blank fields that the chosen mode does not use, and
' clearing waits for a confirmation dialog.
#Region " Imports "

Imports S9_Funcoes
Imports S9_Funcoes.Funcoes
Imports S9_Classes
Imports S9_Ambiente.Ambiente
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Funcoes
Imports JaltaRio_Funcoes.Ex_Enumeradores
Imports S9_Ambiente

#End Region

Public Class Tela_SAT_Configuracao_Rede

#Region " Variaveis "

    ''' <summary>
    ''' Lives as long as the screen and becomes the DataContext on first load, so the bound fields
    ''' read and write this same instance's config.
    ''' </summary>
    Private _Controlador As New Classe_Sat_Interface_Rede

#End Region

    ''' <summary>
    ''' Returns straight away; the clearing itself runs only in ClearAfterDialogConfirmed, when the
    ''' dialog raises Dialogo_Concluido.
    ''' </summary>
    Private Sub B_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar.Click

        Dim dialogo_Confirmacao As New Dialogo(Tela_Raiz,
                       Me.Tela_Em_Si,
                       "Atenção",
                       "Tem certeza que deseja limpar os dados?",
                       {"Sim", "Não"},
                       {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                       False,
                       "Não",
                       Tamanhos_Dialogo_Modal.Mini_x1,
                       Nothing,
                       B_Apagar,
                       False,
                       "",
                       True,
                       False)
        AddHandler dialogo_Confirmacao.Dialogo_Concluido, AddressOf ClearAfterDialogConfirmed


    End Sub

    Private Sub B_Carregar_Config_Click(sender As Object, e As RoutedEventArgs) Handles B_Carregar_Config.Click
        Try
            _Controlador.Carregar_Dados()
            ' The password boxes are not bound, so after a load they must be refilled from config
            ' here; codigo goes into the user password box.
            Text_Senha_Usuario.Password = _Controlador.config.codigo
            Text_Senha_WI_FI.Password = _Controlador.config.senha
            Text_Senha_Proxy.Password = _Controlador.config.proxy_senha
        Catch ex As Exception
            ' Any failure while loading is reported in a dialog tied to the load button, and the
            ' password boxes keep their previous contents.
            Dialogo.Exibir(Tela_Raiz, Me.Tela_Em_Si, "Erro", ex.Message, irAoBotao:=B_Carregar_Config)
        End Try
    End Sub

    Private Sub B_Enviar_Click(sender As Object, e As RoutedEventArgs) Handles B_Enviar.Click

        ' This is the default target for the error dialog, which is replaced below when a
        ' required-field exception names a known field.
        Dim elementoErro As Object = B_Enviar

        ' Clears messages left by a previous attempt, so only errors from this send remain
        ' visible.
        Limpa_Mensagens_Erro(Me)

        ' These copies must come before Enviar_Dados, which can only see the passwords through
        ' config.
        _Controlador.config.codigo = Text_Senha_Usuario.Password
        _Controlador.config.senha = Text_Senha_WI_FI.Password
        _Controlador.config.proxy_senha = Text_Senha_Proxy.Password
        Try
            _Controlador.Enviar_Dados()

            ' The success dialog is gated on Ocorreu_Erro, so if the controller flags an error
            ' without throwing, this handler shows nothing.
            If Not _Controlador.Ocorreu_Erro Then
                Dialogo.Exibir(Tela_Raiz, Me.Tela_Em_Si, "Arquivo",
                               "A Configuração de rede foi enviada e gravada com sucesso em: " & Ambiente.Sistema.StartUpPath & "Configuracao_Rede_SAT.xml",
                               irAoBotao:=B_Enviar)
            End If
        Catch erro_campo_obrigatorio As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Matches on the exact field-name text carried by the exception; a name not listed
            ' leaves the dialog pointing at B_Enviar with no inline message.
            Select Case erro_campo_obrigatorio.Nome_Campo
                Case "Tipo de Rede Lan"
                    elementoErro = Combo_Tipo_Rede_Lan
                    Combo_Tipo_Rede_Lan.Mensagem_Erro = erro_campo_obrigatorio.Message
                Case "IP SAT"
                    elementoErro = Text_IP_SAT
                    Text_IP_SAT.Mensagem_Erro = erro_campo_obrigatorio.Message
                Case "Máscara de Sub-Rede"
                    elementoErro = Text_Mascara_Sub_Rede
                    Text_Mascara_Sub_Rede.Mensagem_Erro = erro_campo_obrigatorio.Message
                Case "Gateway"
                    elementoErro = Text_Gateway
                    Text_Gateway.Mensagem_Erro = erro_campo_obrigatorio.Message
                Case "DNS 1"
                    elementoErro = Text_DNS1
                    Text_DNS1.Mensagem_Erro = erro_campo_obrigatorio.Message
                Case "DNS 2"
                    elementoErro = Text_DNS2
                    Text_DNS2.Mensagem_Erro = erro_campo_obrigatorio.Message
                Case "Nome da Rede"
                    elementoErro = Text_Nome_Rede_WI_FI
                    Text_Nome_Rede_WI_FI.Mensagem_Erro = erro_campo_obrigatorio.Message
                Case "Tipo de Senha"
                    elementoErro = Text_Tipo_Senha
                    Text_Tipo_Senha.Mensagem_Erro = erro_campo_obrigatorio.Message
                ' For password fields only the dialog target changes, and no Mensagem_Erro is set.
                Case "Senha Wi-Fi"
                    elementoErro = Text_Senha_WI_FI
                Case "Proxy IP Servidor"
                    elementoErro = Text_IP_Servidor
                    Text_IP_Servidor.Mensagem_Erro = erro_campo_obrigatorio.Message
                Case "Proxy Porta"
                    elementoErro = Text_Porta
                    Text_Porta.Mensagem_Erro = erro_campo_obrigatorio.Message
                Case "Usuário Proxy"
                    elementoErro = Text_Usuario_Proxy
                    Text_Usuario_Proxy.Mensagem_Erro = erro_campo_obrigatorio.Message
                Case "Senha Proxy"
                    elementoErro = Text_Senha_Proxy
            End Select

            Dialogo.Exibir(Tela_Raiz, Me.Tela_Em_Si, "Erro", erro_campo_obrigatorio.Message, irAoBotao:=elementoErro)

        Catch ex As Exception
            ' Any other exception only shows a dialog; no field is marked.
            Dialogo.Exibir(Tela_Raiz, Me.Tela_Em_Si, "Erro", ex.Message, irAoBotao:=B_Enviar)

        End Try

    End Sub


    ''' <summary>
    ''' Escape closes the screen through the header, and marking the event handled stops the key
    ''' from going any further.
    ''' </summary>
    Private Sub Tela_SAT_Configuracao_Rede_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.Key
            Case Key.Escape
                Cabecalho.Fechar()
                e.Handled = True
        End Select
    End Sub


    Private Sub Tela_SAT_Configuracao_Rede_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local keeps its value between calls, so when WPF raises Loaded again, for
        ' example after re-entering the visual tree, the DataContext is not reset.
        Static _dataLoaded As Boolean = False
        If _dataLoaded Then
            Exit Sub
        End If
        _dataLoaded = True

        Me.DataContext = _Controlador

        Carregar_Dados_Iniciais()

    End Sub

    Private Async Sub Carregar_Dados_Iniciais()
    End Sub

    ''' <summary>
    ''' Branches on the bound config value, not on the combo. For Ethernet it drops the SSID, sets
    ''' security to Nenhuma and clears the Wi-Fi password. For any other type it clears the user and
    ''' the user password box.
    ''' </summary>
    Private Sub Combo_Tipo_Rede_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Combo_Tipo_Rede.SelectionChanged     'LIMPA OS CAMPOS NÃO UTILIZADOS.
        If _Controlador.config.tipoInter = Ex_Enumeradores.Ler_Codigo(Enumerador.SAT.Tipo_Rede_Sat.Ethernet) Then
            _Controlador.config.SSID = ""
            _Controlador.config.seg = Ex_Enumeradores.Ler_Codigo(Enumerador.SAT.Tipo_Seguranca_Rede_Sem_Fio_Sat.Nenhuma)
            Text_Senha_WI_FI.Password = ""
        Else
            _Controlador.config.usuario = ""
            Text_Senha_Usuario.Password = ""
        End If
    End Sub

    Private Sub Combo_Proxy_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Combo_Proxy.SelectionChanged     'LIMPA OS CAMPOS NÃO UTILIZADOS.
        ' Once the proxy is set to Nao_Configurado, its IP, port, user and password are blanked,
        ' so stale proxy data is not kept in config.
        If _Controlador.config.proxy = Ex_Enumeradores.Ler_Codigo(Enumerador.SAT.Tipo_Proxy_Sat.Nao_Configurado) Then
            _Controlador.config.proxy_ip = ""
            _Controlador.config.proxy_porta = ""
            _Controlador.config.proxy_user = ""
            Text_Senha_Proxy.Password = ""
        End If
    End Sub

    Private Sub Combo_Tipo_Rede_Lan_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Combo_Tipo_Rede_Lan.SelectionChanged  'LIMPA OS CAMPOS NÃO UTILIZADOS.
        ' Under DHCP the static IP, mask and gateway are blanked in config; DNS fields are left as
        ' they are.
        If _Controlador.config.tipoLan = Ex_Enumeradores.Ler_Codigo(Enumerador.SAT.Tipo_Lan_Sat.DHCP) Then
            _Controlador.config.lanIP = ""
            _Controlador.config.lanMask = ""
            _Controlador.config.lanGW = ""
        End If
    End Sub


#Region " Preview Text Input para Digitação"

    ''' <summary>
    ''' Filters each typed character: "." always passes, and any other character is blocked when
    ''' Verifica_Tecla_Integer returns an empty string for it. Typing "1" then "." then "a" keeps
    ''' the first two and drops the third.
    ''' </summary>
    Private Sub Text_IP_SAT_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Text_IP_SAT.PreviewTextInput

        If Not (e.Text = ".") Then
            If Verifica_Tecla_Integer(CChar(e.Text), False) = "" Then
                e.Handled = True
            End If
        End If

    End Sub
    Private Sub Text_Mascara_Sub_Rede_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Text_Mascara_Sub_Rede.PreviewTextInput

        If Not (e.Text = ".") Then
            If Verifica_Tecla_Integer(CChar(e.Text), False) = "" Then
                e.Handled = True
            End If
        End If

    End Sub
    Private Sub Text_Gateway_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Text_Gateway.PreviewTextInput

        If Not (e.Text = ".") Then
            If Verifica_Tecla_Integer(CChar(e.Text), False) = "" Then
                e.Handled = True
            End If
        End If

    End Sub
    Private Sub Text_DNS1_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Text_DNS1.PreviewTextInput

        If Not (e.Text = ".") Then
            If Verifica_Tecla_Integer(CChar(e.Text), False) = "" Then
                e.Handled = True
            End If
        End If

    End Sub
    Private Sub Text_DNS2_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Text_DNS2.PreviewTextInput

        If Not (e.Text = ".") Then
            If Verifica_Tecla_Integer(CChar(e.Text), False) = "" Then
                e.Handled = True
            End If
        End If

    End Sub
    ''' <summary>
    ''' A port has no dots, so unlike the address fields every character goes through
    ''' Verifica_Tecla_Integer.
    ''' </summary>
    Private Sub Text_Porta_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Text_Porta.PreviewTextInput

        If Verifica_Tecla_Integer(CChar(e.Text), False) = "" Then
            e.Handled = True
        End If

    End Sub
    Private Sub Text_IP_Servidor_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Text_IP_Servidor.PreviewTextInput

        If Not (e.Text = ".") Then
            If Verifica_Tecla_Integer(CChar(e.Text), False) = "" Then
                e.Handled = True
            End If
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Only the exact answer "Não" cancels; any other selected button clears all controller
    ''' properties. The password boxes are blanked by hand because they are not bound.
    ''' </summary>
    Private Sub ClearAfterDialogConfirmed(Dialogo As Dialogo, ex As Dialogo_Concluido_EventArgs)
        If Dialogo.Botao_Selecionado = "Não" Then
            Exit Sub
        End If

        _Controlador.Limpa_Propriedades()
        Text_Senha_Usuario.Password = ""
        Text_Senha_WI_FI.Password = ""
        Text_Senha_Proxy.Password = ""
    End Sub


End Class
