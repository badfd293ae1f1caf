' A printer parameters panel that binds to its parent screen's data and runs TEF and fiscal
' printer actions through that parent. Tela_Pai must be set before any button or the search box is
' used, because every handler dereferences it. The TEF option is available only with ACP version 2
' or later and a TEF module licence. Atualizar reads the basic software date and additional MFD
' from the fiscal printer on a worker thread, stores them in the controller's line and saves it,
' reporting any failure in a modal dialog.
Imports S9_Funcoes
Imports S9_Ambiente
Imports JaltaRioControls
Imports System.Windows
Partial Public Class UC_Parametros_Impressora_Dados_Impressora
    Private _Tela_Pai As Tela_Parametros_Impressora
    Property Tela_Pai() As Tela_Parametros_Impressora
        Get
            Return _Tela_Pai
        End Get
        Set(value As Tela_Parametros_Impressora)
            _Tela_Pai = value

            'Cadastro
            Me.DataContext = Tela_Pai.DataContext


        End Set
    End Property


    Public Sub New()

        ' Esta chamada é exigida pelo designer.

        InitializeComponent()

        Dim classe_licenca As New S9_Classes.Classe_Licencas

        ' For example, version 1 disables the check even with the licence, and version 2 without
        ' the licence disables it too.
        If (Ambiente.Sistema.Instancia.Versao_ACP_Rodando < 2 OrElse Not classe_licenca.Verifica_Existencia_Licenca(Enumerador.Licencas.Modulos.Modulo_S9_TEF)) Then
            Check_Utilizo_TEF.IsEnabled = False
        End If


    End Sub

    Private Sub B_Atualizar_Click(sender As Object, e As RoutedEventArgs) Handles B_Atualizar.Click
        Atualizar()

    End Sub


    Private Sub B_Seleciona_Caminho_TEF_Click(sender As Object, e As RoutedEventArgs) Handles B_Seleciona_Caminho_TEF.Click
        Dim dialog = New System.Windows.Forms.FolderBrowserDialog With {.SelectedPath = Tela_Pai.Configuracoes.CAMINHO_GERENCIADOR_TEF}

        ' Cancelling, or confirming an empty selection, leaves the configured path unchanged.
        If dialog.ShowDialog() = System.Windows.Forms.DialogResult.OK AndAlso dialog.SelectedPath <> String.Empty Then
            Tela_Pai.Configuracoes.CAMINHO_GERENCIADOR_TEF = dialog.SelectedPath
        End If

    End Sub

    Private Sub Caixa_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Caixa_Busca.Clicou_Lupa
        Dim Margem As Thickness

        ' The search is delegated to the parent's Detalhe_Caixa, passing the Caixa_Busca control
        ' and its current text.
        Tela_Pai.Detalhe_Caixa.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Caixas - Busca", Caixa_Busca, Nothing, Caixa_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Margem, Caixa_Busca, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    <System.Diagnostics.CodeAnalysis.SuppressMessage("RkNetClrAnalysis", "RKCLR1400:Use async/await pattern.")>
    Private Async Sub Atualizar()

        ' Task.Run keeps the printer reads and the save off the UI thread, so Tela_Pai and the
        ' controller are used from a worker thread here.
        Await Task.Run(Sub()
                           Dim controlador = Tela_Pai.Controlador

                           Try
                               controlador.Linha.Data_SB = S9_Classes.Impressora_Fiscal.Instancia.Data_Software_Basico
                               controlador.Linha.MF_Adicional = S9_Classes.Impressora_Fiscal.Instancia.MFD_Adicional
                               controlador.Gravar_Linha()
                           Catch ex As Exception
                               ' The dialog is a UI element, so it must be shown through the
                               ' Dispatcher from this worker thread.
                               Dispatcher.Invoke(Sub()
                                                     Dialogo_Modal.Mostrar("Erro.", "Não foi possível atualizar as informações." & vbNewLine & ex.Message, B_Atualizar, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Medio)
                                                 End Sub)
                               ' Exit Sub leaves only the lambda, so focus is still returned below
                               ' after a failure.
                               Exit Sub

                           End Try
                       End Sub)

        ' This runs after the task finishes, whether the update succeeded or failed.
        Dispatcher.Invoke(Sub() B_Atualizar.Focus())

    End Sub
End Class
