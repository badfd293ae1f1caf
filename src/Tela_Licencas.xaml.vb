' A dockable WPF screen for registering licenses, bound to a license controller that lists, saves
' and replaces them. The constructor makes the controller the DataContext and runs a first search.
' The OK button, or F2, asks the controller to save the current line, shows a waiting indicator,
' searches again and opens a fresh line. Validation exceptions are mapped to the input control at
' fault and its error text. A duplicate license series instead opens a yes/no dialog, and its
' completion handler replaces the license and searches again.
Imports S9_Classe_Dados.Shop9Controle
Imports S9_Classes
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading

Public Class Tela_Licencas
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region " Objetos e Variáveis "

    ''' <summary>
    ''' Objeto usado para compara com as telas e determinar qual ajuda abrir
    ''' </summary>
    Public Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs = S9_Ambiente.Enumerador.Tela_Origem_Logs.Tela_Licencas

    ''' <summary>
    ''' Recreated on every Iniciar_Espera_Pesquisa call, so each search shows a new indicator
    ''' instance.
    ''' </summary>
    Private WithEvents _Espera_Circular As S9_Funcoes.Espera_Circular
    Private WithEvents _Dialogo_Substituir_Licenca As S9_Funcoes.Dialogo
    ''' <summary>
    ''' Declared WithEvents, so any instance assigned here gets its Pesquisa_Concluida handled by
    ''' _Controlador_Pesquisa_Concluida.
    ''' </summary>
    Private WithEvents _Controlador As New Classe_Licencas
    Public ReadOnly Property Controlador As Classe_Licencas
        Get
            ' The field is already created at declaration, so this normally returns that same
            ' instance; it only builds a new one if the field was set to Nothing.
            If IsNothing(_Controlador) Then _Controlador = New Classe_Licencas
            Return _Controlador
        End Get
    End Property

#End Region

#Region " Construtores e Destrutores "
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.DataContext = Controlador
        Controlador.Pesquisar()

    End Sub
#End Region

#Region " Métodos das Classes "

    Private Sub Iniciar_Espera_Pesquisa()

        ' Cria o controle de progresso circular
        _Espera_Circular = New S9_Funcoes.Espera_Circular

        ' Exibe a Tela de Espera 
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_Espera_Circular, Tela_Raiz, Tela_Em_Si)

    End Sub

    Private Sub Tela_Licencas_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        ' A Static local keeps its value between calls, so the focus step runs only on the first
        ' Loaded even if WPF raises Loaded again when the screen is re-added to the visual tree.
        Static Carregado As Boolean = False
        If Carregado Then Exit Sub
        Carregado = True

        Tipo.Focus()
    End Sub

    Private Sub _Dialogo_Substituir_Licenca_Dialogo_Concluido(Dialogo As S9_Funcoes.Dialogo, e As S9_Funcoes.Dialogo_Concluido_EventArgs) Handles _Dialogo_Substituir_Licenca.Dialogo_Concluido
        ' The dialog's default button is "Não"; any other choice, that is "Sim", goes on with the
        ' replacement.
        If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

        ' Substitui a atual pela versão de rede
        Controlador.Substituir_Licenca_Rede()
        ' Exibe a tela de progresso
        Iniciar_Espera_Pesquisa()
        ' Realiza a pesquisa novamente para listar todas as licenças, incluindo a nova licença gravada
        Controlador.Pesquisar()
        ' Foca no controle tipo para iniciar a digitação ou navegar pelos controles
        Tipo.Focus()

    End Sub

    Private Sub B_OK_Click() Handles B_OK.Click

        ' Starts as B_OK so the final message dialog returns focus to the button when no specific
        ' field is identified.
        Dim Controle_Erro As Control = B_OK
        Dim Mensagem As String = ""

        Try
            ' Faz a validação e chama a EntidadeContexto para salvar o item a ser adicionado
            Controlador.Gravar_Linha()

            ' Cria o controle de progresso circular
            Iniciar_Espera_Pesquisa()

            ' Realiza a pesquisa novamente para listar todas as licenças, incluindo a nova licença gravada
            Controlador.Pesquisar()

            ' Cria uma nova linha para receber as informações de digitação
            Controlador.Nova_Linha()
            ' After a successful save, focus goes to Tipo so typing can start on the new line.
            Controle_Erro = Tipo

            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "A licença foi gravada. Por favor saia do sistema e entre novamente para que as alterações tenham efeito.", Nothing, Nothing, False, "",
                                          S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Controle_Erro, Nothing, "", TextAlignment.Center, False, True, False)

            ' Leaves before the shared error dialog at the end of the method.
            Exit Sub

        Catch ex As S9_Excecao.Excecoes.Validacao.Valor_Ja_Esta_na_Lista
            ' Only a duplicate on "Série Licença" gets the replace dialog; for any other field
            ' name the catch ends and the shared dialog below is shown.
            If ex.Nome_Campo = "Série Licença" Then
                ' Exibe Dialogo para Substituir licença
                _Dialogo_Substituir_Licenca = New S9_Funcoes.Dialogo(Tela_Raiz, Tela_Em_Si,
                                                                "Atenção",
                                                                "Não é possível adicionar uma licença de rede quando já existe outra informada. Deseja " & vbCrLf &
                                                                "excluir a licença existente e substituir pela que está sendo informada agora?",
                                                                {"Sim", "Não"},
                                                                {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio,
                                                                Nothing, B_OK, False, "", True, False)
                ' The replacement itself happens later in
                ' _Dialogo_Substituir_Licenca_Dialogo_Concluido, once the user answers.
                Exit Sub
            End If
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            Mensagem = ex.Message
            ' The matched control becomes the focus target and shows the text through
            ' Mensagem_Erro; the combined series/check-digit and repeated-series cases only send
            ' focus to Tipo without marking a field.
            Select Case ex.Nome_Campo
                Case "Tipo"
                    Controle_Erro = Tipo
                    Tipo.Mensagem_Erro = ex.Message
                Case "Série"
                    Controle_Erro = Serie
                    Serie.Mensagem_Erro = ex.Message
                Case "Dígito Verificador"
                    Controle_Erro = DV
                    DV.Mensagem_Erro = ex.Message
                Case "Número de Série / Dígito Verificador"
                    Controle_Erro = Tipo
                Case "Série Repetida"
                    Controle_Erro = Tipo
            End Select
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            Mensagem = ex.Message

            Select Case ex.Nome_Campo
                Case "Tipo"
                    Controle_Erro = Tipo
                    Tipo.Mensagem_Erro = ex.Message
                Case "Série"
                    Controle_Erro = Serie
                    Serie.Mensagem_Erro = ex.Message
                Case "Dígito Verificador"
                    Controle_Erro = DV
                    DV.Mensagem_Erro = ex.Message
            End Select
        Catch ex As Exception
            ' Any other failure only supplies its message, and focus stays on B_OK.
            Mensagem = ex.Message
        End Try

        ' Reached from every catch path that did not exit early, showing Mensagem with focus
        ' returned to Controle_Erro.
        S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "",
                                      S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Controle_Erro, Nothing, "", TextAlignment.Center, False, True, False)
    End Sub

    Private Sub Tela_Licencas_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Assumed handled up front; Case Else resets it so keys not listed keep routing normally.
        e.Handled = True
        Select Case e.Key
            Case Key.F1
                'Abre o arquivo de AJuda
                S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

            Case Key.F2
                ' The IsEnabled checks make F2 and F5 do nothing while the OK button is disabled,
                ' matching what a click could do.
                If B_OK.IsEnabled Then B_OK_Click()
            Case Key.Escape
                If Botoes_Controle_Tela.IsEnabled Then Botoes_Controle_Tela.Fechar()
            Case Key.F5
                If B_OK.IsEnabled Then Controlador.Nova_Linha()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub _Controlador_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles _Controlador.Pesquisa_Concluida
        e.Handled = True
        Me.Dispatcher.BeginInvoke(Sub()
                                  End Sub)
    End Sub

#End Region

#Region " Métodos CallBack "

#End Region

#Region " Métodos Herdados "

#End Region

#Region " Métodos de Terceiros "

#End Region

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' Marking the tunnelling preview event handled keeps double-clicks from reaching the
        ' screen's control buttons.
        e.Handled = True
    End Sub

End Class
