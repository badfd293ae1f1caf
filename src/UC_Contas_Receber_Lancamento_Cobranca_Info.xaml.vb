' Shows the collection details of a receivable entry, reading its data from the controller of the
' enclosing AccountEntryScreen, which is found lazily in the visual tree and cached. The restart
' button asks for confirmation and, on "Sim", runs an awaited chain that summarizes the current
' steps, resets them, searches the accounts again and reloads the tab. A grid button column opens
' the history editor for its row, and a help icon opens a popup, reusing it while it is still
' open.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Ambiente.Enumerador
Imports S9_Funcoes
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Tamanhos_Dialogo_Modal
Imports JaltaRioControls
Imports JaltaRioControls.JaltaRioDataGridColuna_Template
Imports JaltaRioControls.JaltaRioDataGrid

Partial Public Class UC_Contas_Receber_Lancamento_Cobranca_Info
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

#Region "Propriedades"

    Private _telaPai As AccountEntryScreen

    Private ReadOnly Property Tela_Pai As AccountEntryScreen
        Get
            If _telaPai Is Nothing Then
                _telaPai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of AccountEntryScreen)(Me, Nothing)
            End If

            Return _telaPai
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Linha and Cobranca are read from the controller at click time. The confirmation defaults to
    ''' "Não", so nothing changes unless the user picks "Sim".
    ''' </summary>
    Private Sub Atualizar_Passos_Cobranca_Click(sender As Object, e As RoutedEventArgs) Handles Atualizar_Passos_Cobranca.Click
        Dim Conta = Tela_Pai.Controlador.Linha
        Dim Cobranca = Tela_Pai.Controlador.Cobranca

        Dim Dialogo1 = New Dialogo(Tela_Pai.Tela_Raiz,
                    Tela_Pai.Tela_Em_Si,
                    "Atenção",
                    "Essa operação não poderá ser desfeita e todas as informações atuais de cobrança dessa conta serão perdidas. Deseja continuar?",
                    {"Sim",
                    "Não"},
                    {"Estilo_Botao_Apagar",
                    "Estilo_Botao_Busca"},
                    False, "Não", Tamanhos_Dialogo_Modal.Media, Nothing, Atualizar_Passos_Cobranca, False, "", True, False)

        AddHandler Dialogo1.Dialogo_Concluido,
            Async Sub(Dialogo, e1)

                ' Any other clicked text, "Não" included, leaves the steps untouched.
                If (e1.Texto_Clicado = "Sim") Then
                    ' The account's steps are deleted and the search of the accounts in collection puts it back
                    ' on the first step of its group; the tab then reads its steps again.
                    Try
                        Await Cobranca.Gera_Resumo_Contas_Selecionadas(Cobranca.Lista_Passos_Conta)
                        ' The reset is a synchronous call, so it runs through Task.Run to keep the
                        ' UI thread free; it comes after the summary, which needs the current step
                        ' list.
                        Await Task.Run(Sub() Cobranca.Reinicia_Passos_Selecionados())
                        Await Cobranca.Pesquisar_Contas_Em_Cobranca()
                        Await Tela_Pai.Controlador.Carregar_Informacoes_Cobranca()
                    Catch ex As Exception
                        ' A failure at any step skips the remaining ones and only shows the
                        ' message.
                        S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Tamanho:=Tamanhos_Dialogo_Modal.Pequeno, Botao_Fechar:=Atualizar_Passos_Cobranca)
                    End Try
                End If

            End Sub

    End Sub

    Private Sub JaltaRioDataGridColuna_Botao_Botao_Clicado(Sender As Object, e As JaltaRioControls.Botao_Clicado_EventArgs)

        ' The row item must be a View_Financeiro_Cobranca_Passos, otherwise DirectCast throws.
        Dim Info_cobranca = DirectCast(e.Item, S9_Classe_Dados.View_Financeiro_Cobranca_Passos)

        Carregar_Tela_Historico(Info_cobranca)
    End Sub


    Private Async Sub Carregar_Tela_Historico(Item As S9_Classe_Dados.View_Financeiro_Cobranca_Passos)
        Editar_Historico_Cobranca_Click(Item)
    End Sub

    Private Sub B_Ajuda_Importa_Passos_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Importa_Passos.MouseUp
        ' Static keeps the popup across clicks, so a new one is created only when none exists or
        ' the last one was closed, and repeated clicks don't stack popups.
        Static TL_Ajuda As Ajuda_Contas_Receber_Importa_Passos

        If (TL_Ajuda Is Nothing OrElse TL_Ajuda.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado) Then
            TL_Ajuda = New Ajuda_Contas_Receber_Importa_Passos
            TL_Ajuda.Mostrar(Me, B_Ajuda_Importa_Passos, Nothing)
        End If
    End Sub


End Class
