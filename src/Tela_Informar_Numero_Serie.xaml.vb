' Collects a serial number typed into three boxes, plus a company name, and saves it through the
' shared Classe_Geral controller, which the screen also uses as its binding source. The prosseguir
' path joins the boxes into Linha.Numero_Serie_Completo, saves the line, and logs the change. In
' swap mode it also asks the controller to swap the serial before the screen closes. Validation
' failures come back as Tela_Informar_Serie_Incorreta_Exception and are routed to the offending
' field. Cancelling either closes the screen in swap mode or raises Cancelou_Numero_Serie for the
' host to handle.
Imports S9_Ambiente
Imports S9_Classes
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Controls.Primitives
Imports S9_Ambiente.Enumerador
Imports S9_Utilitarios_Dados
Imports S9_Classe_Dados
Imports JaltaRio_Classe_Dados
Imports S9_Funcoes

Public Class Tela_Informar_Numero_Serie
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Used to pick the help file and as the origin of the confirmation logs. The open and close
    ''' logs in Grava_Log always use Licenca_Senha instead.
    ''' </summary>
    Public Property Tela_Enum As Tela_Origem_Logs = Tela_Origem_Logs.Licenca_Senha

    Public Event Cancelou_Numero_Serie()

    ''' <summary>
    ''' Set once in the constructor. It decides both the header and button captions and whether
    ''' B_Sair_Click closes the screen or raises Cancelou_Numero_Serie.
    ''' </summary>
    Private _Trocar_Serie As Boolean = False

    Private WithEvents _Controlador As Classe_Geral

    Public Property Controlador As Classe_Geral
        Get
            Return _Controlador
        End Get
        Set(value As Classe_Geral)
            _Controlador = value
        End Set
    End Property

#Region "Inicializadores"

    Public Sub New(Controlador_Externo As Classe_Geral, Optional Trocar_Serie As Boolean = False,
                   Optional Mostrar_Texto As Boolean = True)
        ' Essa chamada é exigida pelo designer.
        InitializeComponent()
        Controlador = Controlador_Externo

        _Trocar_Serie = Trocar_Serie
        ' The header caption is changed before the opening log is written, so that log names the
        ' swap screen in swap mode.
        If _Trocar_Serie Then
            Cab_Nome.Text = "Trocar Número de Série"
            B_Sair.Content = "Cancelar"
        End If

        ' Bindings in the XAML resolve against the controller, so the screen and the controller
        ' share the same Linha data.
        Me.DataContext = Controlador

        If Not Mostrar_Texto Then
            Texto_Boas_Vindas.Visibility = Windows.Visibility.Hidden
        End If

        ' The caption is passed as both screen and description. In swap mode Grava_Log therefore
        ' stores "Trocar Número de Série - Trocar Número de Série".
        Grava_Log(Cab_Nome.Text, Funcoes_Util_Dados.Modulo_Log.Tela, Cab_Nome.Text, Funcoes_Util_Dados.Tipo_Log.Abriu)

    End Sub

    Private Sub Tela_Informar_Numero_Serie_Concluiu_Fechar(sender As Object, e As RoutedEventArgs) Handles Me.Concluiu_Fechar
        Grava_Log(Cab_Nome.Text, Funcoes_Util_Dados.Modulo_Log.Tela, Cab_Nome.Text, Funcoes_Util_Dados.Tipo_Log.Concluiu_Fechar)
    End Sub

    Private Sub Tela_Informar_Numero_Serie_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        e.Handled = True '# Assumo inicialmente que o evento sera totalmente processado aqui e ninguem mais devera tratar
        '#RESOURCES: Modificadores de Combinações de Teclas
        Dim Alt = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Alt) = ModifierKeys.Alt)
        ' Alt+F4 arrives as Key.System with the real key in SystemKey, so the key is unwrapped
        ' before the check. The Select below tests the raw e.Key.
        Dim Tecla = If(e.Key = Key.System, e.SystemKey, e.Key)
        If Tecla = Key.F4 AndAlso Alt = True Then : B_Sair_Click() : Exit Sub : End If
        Select Case e.Key
            Case Key.F1
                '#RESOURCES: Ajuda    (AJUDA)    F1    Acessa o Arquivo de Ajuda
                Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)
            Case Key.F2
                '#RESOURCES: Continuar    (CONTINUAR)    F2    Confirma o número de série
                B_Prosseguir_Click()
            Case Key.Escape
                '#RESOURCES: Cancelar    (CANCELAR)    ESC    Cancela a operação
                B_Sair_Click()
            Case Key.F4
                '#RESOURCES: Sair     (CANCELAR)     Alt + F4     Cancela a operação
                If Alt = True Then : B_Sair_Click() : End If
            Case Else
                ' Only unmatched keys go on to other handlers; every shortcut above stays
                ' consumed.
                e.Handled = False '#  Se nenhuma tecla de atalho foi premida, quero que o evento seja manuseado por outros manipuladores
        End Select
    End Sub

#End Region

    Private Sub B_Prosseguir_Click() Handles B_Prosseguir.Click

        Dim Botao_Erro As Control = B_Prosseguir
        Dim MSGBox_Padrao As String = String.Empty

        Try

            ' No separators are added. Six, six and four characters give a 16-character serial,
            ' for example "ABC123" & "DEF456" & "7890".
            Controlador.Linha.Numero_Serie_Completo = Serie1.Text & Serie2.Text & Serie3.Text
            ' The fiscal flag from Ambiente is passed in one argument and its negation in the
            ' next, so exactly one of those two is True.
            Controlador.Gravar_Linha(False, Ambiente.Fiscal.Geral.Executando_Fiscal, Not Ambiente.Fiscal.Geral.Executando_Fiscal)

            Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Tela, Me.Tela_Enum,
                       Funcoes_Util_Dados.Tipo_Log.Mudou_Operacao,
                       Funcoes_Util_Dados.Nivel_Log.Padrao, "Informando Código de Liberação para empresa " &
                       Controlador.Linha.Nome_Empresa, 0, 0, "Codigo da Empresa: " & Controlador.Linha.Cod_Empresa &
                       ", Numero de Série: " & Controlador.Linha.Numero_Serie_Completo,
                       Ambiente.Filial_Atual.Instancia.Ordem, 0, False)

            ' The swap runs only after the line has been saved. It is followed by a second log
            ' entry with the same text.
            If _Trocar_Serie Then
                _Controlador.Trocar_Numero_Serie()

                Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Tela, Me.Tela_Enum,
                           Funcoes_Util_Dados.Tipo_Log.Mudou_Operacao,
                           Funcoes_Util_Dados.Nivel_Log.Padrao, "Informando Código de Liberação para empresa " &
                           Controlador.Linha.Nome_Empresa, 0, 0, "Codigo da Empresa: " & Controlador.Linha.Cod_Empresa &
                       ", Numero de Série: " & Controlador.Linha.Numero_Serie_Completo,
                       Ambiente.Filial_Atual.Instancia.Ordem, 0, False)

            End If

            ' Reached only when nothing above threw, so on any error the screen stays open with
            ' the typed values.
            Fechar(False)

        Catch ex As Tela_Informar_Serie_Incorreta_Exception

            ' The exception names the field that failed. That field gets the message and is passed
            ' to the dialog as the control tied to the error.
            Dim Campo As String = ex.Nome_Campo
            Select Case Campo
                Case "Série 1"
                    Botao_Erro = Serie1
                    Serie1.Mensagem_Erro = ex.Message
                Case "Série 2"
                    Botao_Erro = Serie2
                    Serie2.Mensagem_Erro = ex.Message
                Case "Série 3"
                    Botao_Erro = Serie3
                    Serie3.Mensagem_Erro = ex.Message
                Case "Nome da Empresa"
                    Botao_Erro = Nome_Empresa
                    Nome_Empresa.Mensagem_Erro = ex.Message
                ' For a whole-number failure, no single box gets a message; Serie1 is only chosen
                ' as the control handed to the dialog.
                Case "Número de Série"
                    Botao_Erro = Serie1
            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Botao_Erro, Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As Exception
            ' Any other failure shows its message against B_Prosseguir, the default error control.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Botao_Erro, Nothing, "", TextAlignment.Center, False, True, False)
        End Try

    End Sub

    Private Sub B_Sair_Click() Handles B_Sair.Click

        If _Trocar_Serie Then
            Fechar(False)
        Else
            ' Outside swap mode the screen does not close itself; whoever subscribed to
            ' Cancelou_Numero_Serie decides what happens.
            RaiseEvent Cancelou_Numero_Serie()
        End If

    End Sub

    Private Sub Tela_Informar_Numero_Serie_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Serie1.Focus()
    End Sub

    Private Sub Serie1_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Serie1.TextChanged
        ' The check is for an exact length of 6, so focus moves when the sixth character is typed.
        ' Pasting a longer text does not trigger it.
        If Serie1.Text.Length = 6 Then
            Serie2.Focus()
        End If
    End Sub

    Private Sub Serie2_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Serie2.TextChanged
        If Serie2.Text.Length = 6 Then
            Serie3.Focus()
        End If
    End Sub

    Private Sub Serie3_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Serie3.TextChanged
        ' The last block is four characters; when it is full, focus jumps to the company name.
        If Serie3.Text.Length = 4 Then
            Nome_Empresa.Focus()
        End If
    End Sub

    ''' <summary>
    ''' The fiscal boxes advance with the same 6/6/4 lengths, but B_Prosseguir_Click reads only
    ''' Serie1 to Serie3.
    ''' </summary>
    Private Sub Serie1_Fiscal_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Serie1_Fiscal.TextChanged
        If Serie1_Fiscal.Text.Length = 6 Then
            Serie2_Fiscal.Focus()
        End If
    End Sub

    Private Sub Serie2_Fiscal_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Serie2_Fiscal.TextChanged
        If Serie2_Fiscal.Text.Length = 6 Then
            Serie3_Fiscal.Focus()
        End If
    End Sub

    Private Sub Serie3_Fiscal_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Serie3_Fiscal.TextChanged
        If Serie3_Fiscal.Text.Length = 4 Then
            Nome_Empresa.Focus()
        End If
    End Sub

#Region "Ajudas"

    ''' <summary>
    ''' Kept so that a click while the popup is open does not create a second one.
    ''' </summary>
    Private etn As Ajuda_Nome_Empresa

    Private Sub B_Nome_Empresa_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles B_Nome_Empresa.MouseDown
        ' A new popup is built only when none exists or the previous one has closed.
        If etn Is Nothing OrElse etn.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            etn = New Ajuda_Nome_Empresa
            etn.Mostrar(Me, Me.B_Nome_Empresa)
        End If
    End Sub

#End Region

#Region "Somente Oculta o Duplo Click"
    Private Sub Cabecalho_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Cabecalho.PreviewMouseDoubleClick
        ' Marking the preview event handled stops the double-click from reaching the header.
        e.Handled = True
    End Sub
#End Region

#Region "Interpretadores"

    Private Sub Grava_Log(Tela As String, Modulo As Funcoes_Util_Dados.Modulo_Log, Descricao As String, Funcao As Funcoes_Util_Dados.Tipo_Log)
        ' The log always records Licenca_Senha as origin and joins screen and description with " -
        ' ", whatever Tela_Enum holds.
        Funcoes_Util_Dados.Gravar_Log(Modulo, Tela_Origem_Logs.Licenca_Senha, Funcao, Funcoes_Util_Dados.Nivel_Log.Padrao, Tela & " - " & Descricao, 0, 0, "", Ambiente.Filial_Atual.Instancia.Ordem, 0, False)
    End Sub

#End Region

End Class
