' Lets the user pick a .FR9 configuration file and has a Classe_Fiscal_Importa_Config_Impressora
' controller read it. The controller is also the DataContext, so the bindings see its path and its
' state. The cancel and back buttons only raise events for the host to act on. Escape behaves like
' cancel, and F2 calls B_Ok_Click when that button is enabled.
Imports S9_Classes
Imports System.ComponentModel
Imports System.Windows
Imports S9_Funcoes
Imports JaltaRio_Funcoes

Partial Public Class UC_Fiscal_Ler_Arq_Config_Impressora
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region "Eventos"
    Event Configuracao_Obtida(Dados_ECF As Dados_Resposta_ECF, Impressora As IImpressorasFiscais)
    Event Cancelou()
    Event Voltar()

#End Region

#Region "Variáveis/Constantes"

    Private _Controlador As Classe_Fiscal_Importa_Config_Impressora

#End Region
    Public Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        _Controlador = New Classe_Fiscal_Importa_Config_Impressora

        DataContext = _Controlador
    End Sub

#Region "Click Botões"
    Private Sub B_Selecionar_Arquivo_Click(sender As Object, e As RoutedEventArgs) Handles B_Selecionar_Arquivo.Click
        '  Leitura do arquivo de resposta
        Dim caixa_dialogo_abrir = New Microsoft.Win32.OpenFileDialog()
        caixa_dialogo_abrir.DefaultExt = ".FR9"
        caixa_dialogo_abrir.Filter = "Configuração do Shop 9 Fiscal (.FR9)|*.FR9"
        ' Opening the dialog on the previous path lets the user quickly pick the same file again.
        caixa_dialogo_abrir.FileName = _Controlador.Caminho_Arquivo

        ' The path is cleared before the dialog opens, so a cancelled dialog leaves it empty.
        _Controlador.Caminho_Arquivo = ""

        ' ShowDialog returns a nullable Boolean, and GetValueOrDefault treats Nothing the same as
        ' a cancel.
        If (caixa_dialogo_abrir.ShowDialog().GetValueOrDefault()) Then
            _Controlador.Caminho_Arquivo = caixa_dialogo_abrir.FileName
            Try
                _Controlador.Ler_Arquivo()
            Catch ex As Exception
                Dialogo_Modal.Mostrar("Configuração", "Não foi possivel ler o arquivo de configuração.", B_Selecionar_Arquivo, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Medio)
                ISDebug.Print(ex, "Leitura arquivo resposta")
            End Try
            Return
        Else
            _Controlador.Caminho_Arquivo = ""
            Return
        End If
    End Sub

    Private Sub B_Cancelar_Click(sender As Object, e As RoutedEventArgs) Handles B_Cancelar.Click
        RaiseEvent Cancelou()
    End Sub

    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click
        RaiseEvent Voltar()

    End Sub

    Private Sub UC_Fiscal_Rel_Espelho_MFD_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Keys are marked handled up front and released only for keys other than F2 and Escape. F2
        ' is therefore swallowed even while OK is disabled.
        e.Handled = True

        Select Case e.Key
            Case Input.Key.F2
                If B_Ok.IsEnabled Then
                    B_Ok_Click(sender, e)
                End If

            Case Input.Key.Escape
                B_Cancelar_Click(sender, e)

            Case Else
                e.Handled = False

        End Select
    End Sub
#End Region

End Class
