' Holds the small callbacks and event forwarders of the client/supplier edit screen. It queues
' photo loading onto the UI dispatcher, moves focus after dialogs and deletes, and clears the
' pending-lookup state for photo, contacts and mailing. It runs the delete-and-log flow and adapts
' WPF event signatures to parameterless routines. Each Finish method resets a _Rodando_ flag and
' its matching _Espera_ field together. The nested BuscaClosure carries a search's value, filters
' and screen so its methods can be handed on as delegates.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Shapes
Imports System.Data.Entity.Infrastructure
Imports S9_Utilitarios_Dados

Partial Public Class Tela_Cli_For
    Inherits UserControl
    Implements ITela_Edicao_Local

#Region "Controles"

#End Region 'OK

#Region "Foto"

    Private Sub BeginLoadFoto()
        ' BeginInvoke returns at once and runs ShowFoto later on this control's dispatcher, so the
        ' image and visibility changes happen on the UI thread whatever thread calls this.
        Me.Dispatcher.BeginInvoke(New UiCallback(AddressOf ShowFoto))
    End Sub

    Private Sub ShowFoto()

        ' The photo is looked up by the current row's Ordem, not by its Codigo.
        Foto_Cabecalho.Imagem = _Controlador_Cli_For.Controlador_Fotos.Acha_Foto_CliFor(_Controlador_Cli_For.Linha.Ordem)

        ' When no photo is found, the placeholder is shown; otherwise it is collapsed so the two
        ' never display together.
        If Foto_Cabecalho.Imagem Is Nothing Then
            Foto_Padrao.Visibility = Visibility.Visible
        Else
            Foto_Padrao.Visibility = Visibility.Collapsed
        End If

        ' Runs after the image is assigned so DChecker reads the newly loaded state, not the
        ' previous one.
        DChecker.Ler_Imagem(Foto_Cabecalho, False)
        DChecker.Ler_Container(Grid_Foto_Cabecalho, False, False)

    End Sub

    Private Sub FinishAchaFoto()
        ' The running flag and the pending reference are cleared as a pair; the other Finish
        ' methods below follow the same pattern.
        _Rodando_Acha_Foto = False
        _Espera_Foto = Nothing
    End Sub

#End Region 'OK

#Region "Contato"

    Private Sub FocusContatoNome()
        _Cli_For_Contato.Nome.Focus()
    End Sub

    Private Sub FocusAdicionarContato()
        _UC_Cadastrais.B_Adicionar_Contato.Focus()
    End Sub

    Private Sub MoveFocusNextAfterFoto()
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    Private Sub FinishAchaContatoEfetuado()
        _Rodando_Acha_Efetuado = False
        _Espera_Contato_Efetuado = Nothing
    End Sub

    Private Sub MoveFocusNextAfterContato()
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    Private Sub AchaContatos()
        _Controlador_Cli_For.Acha_Contatos(True)
    End Sub

    Private Sub FinishAchaContato()
        _Rodando_Acha_Contato = False
        _Espera_Contato = Nothing
    End Sub

#End Region 'OK

#Region "Mala Direta"

    Private Sub AchaMalaDireta()
        _Controlador_Cli_For.Acha_Mala_Direta(False)
    End Sub

    Private Sub FinishAchaMalaDireta()
        _Rodando_Acha_Mala = False
        _Espera_Mala = Nothing
    End Sub

#End Region 'OK

#Region "Setar Foto"

    Private Sub SetarFocoInicial()
        Setar_Foco(0, False)
    End Sub

    Private Sub ConfirmarApagarFoto(Dlg As S9_Funcoes.Dialogo, e1 As S9_Funcoes.Dialogo_Concluido_EventArgs)

        ' Only the exact text "Sim" proceeds; any other button, or a different casing, cancels and
        ' just restores focus.
        If Dlg.Botao_Selecionado <> "Sim" Then
            Setar_Foco(0, False)
            Exit Sub
        End If

        ' Clears the photo on the photo controller's row and on the header; nothing is saved here.
        _Controlador_Cli_For.Controlador_Fotos.Linha.Foto = Nothing
        Foto_Cabecalho.Imagem = Nothing
        Foto_Padrao.Visibility = Visibility.Visible

        Setar_Foco(0, False)

    End Sub

    Private Sub FocusAposDialogo()
        Setar_Foco(0, False)
    End Sub

    Private Sub MoveFocusNextAfterDialogo()
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

#End Region 'OK

#Region "Apagar"

    Private Sub ApagarCliFor()

        Dim Codigo_Apagado As Long
        Dim Descricao_Log As String

        Try

            ' Captured before Apagar_Linha so both log entries describe the row that was deleted,
            ' e.g. "Ordem:12 Código:345 Nome:Ana".
            Codigo_Apagado = Controlador_Cli_For.Linha.Codigo

            Descricao_Log = "Ordem:" & Controlador_Cli_For.Linha.Ordem & " Código:" & Controlador_Cli_For.Linha.Codigo & " Nome:" & Controlador_Cli_For.Linha.Nome

            Controlador_Cli_For.Apagar_Linha()

            ' Two logs are written: the general one records only the code, the structured one gets
            ' the full description.
            Grava_Log("Apagou registro: " & Codigo_Apagado, Funcoes_Util_Dados.Tipo_Log.Apagar)

            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Cadastros, S9_Classe_Dados.Util.Log.[Enum].Telas.Clientes_Fornecedores, S9_Classe_Dados.Util.Log.[Enum].Acao_BASICO.Apagar, Descricao_Log)

            ' The dirty checker is restarted before B_Novo_Click opens a blank record.
            Iniciar_DirtyChecker()

            B_Novo_Click()

        Catch ex As Exception

            ' An exception at any step skips the rest; if Apagar_Linha throws, nothing is logged
            ' and the screen keeps the current record.
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)

        End Try

    End Sub

    Private Sub MoveFocusNextAfterApagar()
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

#End Region 'OK

#Region "Codigo Altera"

    Private Sub FocusNovoCodigo()
        _UC_Altera_Codigo.Novo_Codigo.Focus()
    End Sub

    Private Sub FocusBotaoNovo()
        B_Novo.Focus()
    End Sub

#End Region 'OK

#Region "Tela Altera Vendedor"

    Private Sub MoveFocusAlteraVendedor()
        _Tela_Altera_Vendedor.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

#End Region 'OK

#Region "Ultimas Entradas"

    Private Shared Function ToUltimoAcesso(Recente As Object) As S9_Classe_Dados.Ultimos_Acessos
        ' CType raises InvalidCastException when Recente is not an Ultimos_Acessos.
        Return CType(Recente, S9_Classe_Dados.Ultimos_Acessos)
    End Function

    Private Function IsUltimoAcessoAtual(Recente As S9_Classe_Dados.Ultimos_Acessos) As Boolean
        ' A recent-access entry matches when its Codigo_Inteiro equals the row's Ordem.
        Return Recente.Codigo_Inteiro = _Controlador_Cli_For.Linha.Ordem
    End Function

#End Region 'OK

#Region "Atualizar_Ordem"

    Private Function IsLinhaOriginal(Linha_Original As DbEntityEntry) As Boolean
        ' Selects the tracked entry whose entity equals the row currently being edited.
        Return Linha_Original.Entity.Equals(Controlador_Cli_For.Linha)
    End Function

    Private Sub RaiseGravouCliFor(Dialogo As S9_Funcoes.Dialogo, args As S9_Funcoes.Dialogo_Concluido_EventArgs)
        RaiseEvent Gravou_Cli_For(Controlador_Cli_For.Linha)
    End Sub

    ''' <summary>
    ''' Predicate for searching collections by Ordem; any item that is not a Cli_For makes CType
    ''' throw. MatchesOrdemLinha below applies the same test.
    ''' </summary>
    Private Function MatchesOrdemCliFor(A As Object) As Boolean
        Return CType(A, S9_Classe_Dados.Cli_For).Ordem = Controlador_Cli_For.Linha.Ordem
    End Function

    Private Function MatchesOrdemLinha(A As Object) As Boolean
        Return CType(A, S9_Classe_Dados.Cli_For).Ordem = Controlador_Cli_For.Linha.Ordem
    End Function

    Private Sub RaiseEditarTerminou()
        RaiseEvent Editar_Terminou()
    End Sub

#End Region 'OK

#Region "Funcoes Chamadas Por Vários Pontos"

    ''' <summary>
    ''' Runs on every MouseEnter, so the data is reloaded each time the pointer hovers the icon.
    ''' </summary>
    Private Sub CarregaFuncionarioCadastrou() Handles Icone_Data_Cadastro.MouseEnter
        Controlador_Cli_For.Carrega_Dados_Funcionario_Cadastrou()
    End Sub

    Private Sub PreencheUltimaCompra() Handles Icone_Ultima_Compra.MouseEnter
        Controlador_Cli_For.Preenche_Dados_Ultima_Compra()
    End Sub

#End Region 'OK

#Region "Menus Automaticos"

    ''' <summary>
    ''' These handlers only drop the WPF sender and arguments and forward to the parameterless
    ''' routines.
    ''' </summary>
    Private Sub OnRecBloqueadoIsHitTestVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Rec_Bloqueado.IsHitTestVisibleChanged
        Rec_Bloqueado_IsHitTestVisibleChanged()
    End Sub

    Private Sub OnRecInativoIsHitTestVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Rec_Inativo.IsHitTestVisibleChanged
        Rec_Inativo_IsHitTestVisibleChanged()
    End Sub

    Private Sub OnRecSPCIsHitTestVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Rec_SPC.IsHitTestVisibleChanged
        Rec_SPC_IsHitTestVisibleChanged()
    End Sub

    Private Sub OnSliderMenuSelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Slider_Menu.SelectionChanged
        Slider_Menu_SelectionChanged()
    End Sub

#End Region 'OK

#Region "Botões Internos"

    Private Sub OnNovoClicked(sender As Object, e As RoutedEventArgs) Handles B_Novo.Click
        B_Novo_Click()
    End Sub

    Private Sub OnVoltarClicked(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click
        B_Voltar_Click()
    End Sub

    Private Sub OnInformacoesClicked(sender As Object, e As RoutedEventArgs) Handles B_Informacoes.Click
        B_Informacoes_Click()
    End Sub

#End Region 'OK

#Region "Classes Internas"

    Friend Class BuscaContext
        Public Indice As Integer
    End Class

    ''' <summary>
    ''' Groups the search inputs with the screen so BuscarAcha, MostrarResultadoBusca and
    ''' FinalizarEdicao can be passed as callbacks without extra parameters.
    ''' </summary>
    Friend Class BuscaClosure

        Public Codigo As Object
        Public SomenteAtivos As Boolean
        Public Valor As Object
        Public Tela As Tela_Cli_For

        Public Sub BuscarAcha()
            ' CLng throws if Valor cannot be converted; the result display is queued only when
            ' Acha1 returns False.
            If Not Tela._Controlador_Cli_For.Acha1(CLng(Valor), SomenteAtivos, False) Then
                Tela.Dispatcher.BeginInvoke(New UiCallback(AddressOf MostrarResultadoBusca))
            End If
        End Sub

        Public Sub MostrarResultadoBusca()

            ' A search error message takes precedence; otherwise Codigo = 0 starts a new row and
            ' reports not found; in any other case nothing is shown.
            If Not String.IsNullOrEmpty(Tela.Controlador_Cli_For.Mensagem_Erro_Busca) Then

                S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", Tela.Controlador_Cli_For.Mensagem_Erro_Busca, Tela.UC_Cadastrais.Codigo, Nothing, Nothing, False, "OK", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio)

            ElseIf Codigo = 0 Then

                ' The new row is created before the dialog appears, so the screen is already blank
                ' when the user reads the message.
                Tela._Tela_Pai.Controlador.Nova_Linha()

                S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "O registro não foi encontrado.", Tela.B_Novo, Nothing, Nothing, False, "OK", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio)

                Tela.UC_Cadastrais.Codigo.Focus()

            End If

        End Sub

        Public Sub FinalizarEdicao()
            ' Valor serves both as the search value and as the focus argument here, and focus is
            ' set before Editar_Terminou is raised.
            Tela.Setar_Foco(Valor, False)
            Tela.RaiseEditarTerminou()
        End Sub

    End Class

    Friend Class DocumentsContext
        Public BuscaFonte As DocumentRegistrationScreen
        Public Tela As Tela_Cli_For
    End Class

#End Region 'OK

End Class
