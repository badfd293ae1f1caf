' Code-behind for a supplier-order report window. The user picks a branch and a supplier through
' lookup screens, then printing asks Controlador to search. When Controlador raises
' Pesquisa_Concluida, a modal waiting overlay is shown and the report is opened with
' Caminho_Arquivo. That path is shared state, set only by the Save and Open text handlers, which
' also write and read Controlador.Texto_RTF. Ctrl+P prints and Escape closes the screen.
Imports System.Windows.Threading
Imports JaltaRio_Funcoes
Imports System.IO
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports S9_Utilitarios_Dados
Imports System.Data.Entity
Imports System.Linq
Imports S9_Classe_Dados.Util.Log
Imports S9_Funcoes
Imports System.Threading.Thread

Public Class Tela_Rel_Pedido_Fornecedor


#Region " Propriedades e Variáveis "

    ''' <summary>
    ''' Serves as the window's DataContext; WithEvents lets Controlador_Pesquisa_Concluida receive
    ''' its search-finished event.
    ''' </summary>
    Private WithEvents Controlador As New Classe_Pedido_Fornecedor_Relatorio

    ''' <summary>
    ''' One overlay instance is reused every time a report is opened.
    ''' </summary>
    Private Tela_Espera As New Espera_Circular

    ''' <summary>
    ''' Rebuilt on every supplier lookup; because the field is WithEvents, the Terminou_Pesquisa
    ''' handler follows whichever instance is currently assigned.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)


    ''' <summary>
    ''' Stays Nothing until a Save or Open dialog succeeds, and is passed to Abrir_Relatorio as it
    ''' stands at that moment.
    ''' </summary>
    Private Caminho_Arquivo As String


#End Region

#Region " Construtor "

    Public Sub New()
        InitializeComponent()
        Me.DataContext = Controlador
    End Sub

#End Region

#Region " Procedimentos Privados "

    Private Sub Text_Filial_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Filial.Clicou_Lupa
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Text_Filial, nothing, Text_Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.MODULO_CADASTROS)
    End Sub

    Private Sub Text_Fornecedor_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Fornecedor.Clicou_Lupa
        ' filial is the element focused after a selection and the supplier box the one focused on
        ' cancel; Fornecedor keeps its default True, so suppliers are searched.
        Prepara_Fornecedor_Cliente(filial, Text_Fornecedor.Text, Text_Fornecedor)
    End Sub

    Private Sub Prepara_Fornecedor_Cliente(ByVal Retorno_Foco As Object, ByVal Texto_Inicial As String, ByVal Retorno_Foco_Cancelamento As Object, Optional ByVal Fornecedor As Boolean = True)
        ' The title becomes "Fornecedores - Busca" or "Clientes - Busca" from the flag.
        _Pesquisa_Fornecedor_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)(IIf(Fornecedor, "Fornecedores", "Clientes") & " - Busca", {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New CustomerSupplierSearchFilterView, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.SHOP, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        ' Any later template change turns photo search on, while the next line enables it at start
        ' only for the complete layout.
        AddHandler _Pesquisa_Fornecedor_Cliente.Alterou_Template,
            Sub()
                _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = True
            End Sub
        _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = (_Pesquisa_Fornecedor_Cliente.Layout_Inicial = "Busca_Completa_CliFor")
        ' The filter is cleared before setting flags, so only one of client or supplier is
        ' searched, active records only, three per page.
        With _Pesquisa_Fornecedor_Cliente.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Tipo_Cliente = Not Fornecedor
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = Fornecedor
            .Tipo_Funcionario = False
            .Ativo = True
            .Registros_Pagina = 3
        End With
        ' Makes the lookup at least as large as this screen.
        _Pesquisa_Fornecedor_Cliente.MinHeight = Me.ActualHeight
        _Pesquisa_Fornecedor_Cliente.MinWidth = Me.ActualWidth
        _Pesquisa_Fornecedor_Cliente.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Retorno_Foco, Texto_Inicial, New Thickness(10, 10, 10, 10), Retorno_Foco_Cancelamento, , Botoes_Controle_Tela.Mostrar_Chanfro)
    End Sub

    ''' <summary>
    ''' Runs when the supplier lookup closes, either cancelled or with a selected record.
    ''' </summary>
    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor_Cliente.Terminou_Pesquisa
        If Cancelado Then
            Text_Fornecedor.Focus()
        Else
            ' The record is accepted only if its Tipo matches the supplier code; anything else
            ' clears the field and returns focus for another try.
            If CType(Entidade_Selecionada, Cli_For).Tipo = Ler_Codigo(Tipos_Cliente.Fornecedor) Then
                ' The three values are written while Desabilita_Buscas is True, and it is reset to
                ' False right after. Valor_Chave gets Codigo, Valor_Salvar gets Ordem and
                ' Valor_Detalhe gets Nome.
                Controlador.Detalhe_Fornecedor.Desabilita_Buscas = True
                Controlador.Detalhe_Fornecedor.Valor_Chave = CType(Entidade_Selecionada, Cli_For).Codigo
                Controlador.Detalhe_Fornecedor.Valor_Salvar = CType(Entidade_Selecionada, Cli_For).Ordem
                Controlador.Detalhe_Fornecedor.Valor_Detalhe = CType(Entidade_Selecionada, Cli_For).Nome
                Controlador.Detalhe_Fornecedor.Desabilita_Buscas = False
            Else
                ' Clearing uses 0, 0 and an empty name, mirroring the three fields set on a valid
                ' supplier.
                Controlador.Detalhe_Fornecedor.Desabilita_Buscas = True
                Controlador.Detalhe_Fornecedor.Valor_Chave = 0
                Controlador.Detalhe_Fornecedor.Valor_Salvar = 0
                Controlador.Detalhe_Fornecedor.Valor_Detalhe = ""
                Controlador.Detalhe_Fornecedor.Desabilita_Buscas = False
                Text_Fornecedor.Focus()

            End If
        End If
    End Sub

    Private Sub Tela_Rel_Pedido_Fornecedor_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        Dim Tecla_Predionada As Boolean

        ' Assumes the key is consumed and sets Handled back to False for every key it does not act
        ' on, so only Ctrl+P and Escape are swallowed.
        e.Handled = True
        Tecla_Predionada = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control)

        Select Case e.Key
            Case Key.P
                If Tecla_Predionada Then
                    ' Ctrl+P respects the button's enabled state, the same as a mouse click.
                    If btnImprimir.IsEnabled Then
                        btnImprimir_Click()
                    End If
                Else
                    e.Handled = False
                End If
            Case Key.Escape
                Botoes_Controle_Tela.Fechar()

            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub Tela_Rel_Pedido_Fornecedor_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        ' The Static flag keeps focus from jumping back to Text_Filial if Loaded fires again.
        Static Carregado As Boolean = False
        If Carregado Then Exit Sub
        Carregado = True
        Text_Filial.Focus()
    End Sub

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' Double-clicks on the control buttons are swallowed unless Acoplado is True.
        If Not Acoplado Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

#End Region

#Region " Métodos Privados "

    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        Try

            ' Without the Corporate flag a notice is shown and no search or log happens.
            If Not Ambiente.Seguranca.Habilita_Corporate Then
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Este relatório é exclusivo das versões Corporate / Corporate Plus.",, , , "",, , btnImprimir)
                Exit Sub
            End If

            ' Only starts the search; the report is opened in Controlador_Pesquisa_Concluida. If
            ' this call throws, the log line is skipped and the message is shown instead.
            Controlador.Pesquisar_Pedido_Fornecedor()

            Dim msn As String

            msn = "Imprimiu relatório"
            Log.Escrever([Enum].Modulo.MOVIMENTO, [Enum].Telas.REL_PEDIDO_FORNECEDOR, [Enum].Acao_INTERMEDIARIO.IMPRESSAO, msn)

        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message,, , , "",, , btnImprimir)


        End Try

    End Sub

    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida

        e.Handled = True

        ' On error the message is shown and focus moves to the next element after the dialog.
        If Not e.Exception Is Nothing Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message,,,, "",, , , Sub() MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)))
        Else
            ' On success a modal wait overlay opens with a 300 ms animation. After it loads it
            ' takes focus and waits one second. The report is then opened through the Dispatcher,
            ' with focus set to return to btnImprimir.
            Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, FecharTelaTemp:=False, AnimacaoTempoTela:=300, AnimacaoTempoTelaFechar:=0, DialogoModal:=True,
               DepoisDeCarregar:=Async Sub()
                                     Tela_Espera.Focusable = True
                                     Tela_Espera.Focus()
                                     Await Task.Delay(1000)
                                     Dispatcher.BeginInvoke(Sub()
                                                                Relatorio.Retorno_Foco = btnImprimir
                                                                Controlador.Abrir_Relatorio(Caminho_Arquivo)
                                                            End Sub)
                                 End Sub)
        End If

    End Sub


    ''' <summary>
    ''' Writes Texto_RTF to the chosen file and remembers the path for later report opening.
    ''' </summary>
    Private Sub Text_Salvar_Click(sender As Object, e As RoutedEventArgs) Handles Text_Salvar.Click
        Dim S As New Forms.SaveFileDialog
        Dim W As StreamWriter

        S.Filter = "Texto para Relatório | *.txt"
        S.InitialDirectory = S9_Ambiente.Ambiente.Sistema.StartUpPath
        With S
            If .ShowDialog <> Forms.DialogResult.Cancel AndAlso .FileName <> "" Then
                Caminho_Arquivo = .FileName
                ' Checks for ".txt" anywhere in the path. So "rel" becomes "rel.txt", but
                ' "a.txt.bak" is left unchanged.
                If Not Caminho_Arquivo.Contains(".txt") Then
                    Caminho_Arquivo = Caminho_Arquivo & ".txt"
                End If

                W = New StreamWriter(Caminho_Arquivo)
                W.Write(Controlador.Texto_RTF)
                w.Flush()
                W.Close()
            End If
        End With

    End Sub

    ''' <summary>
    ''' Loads a text file into Texto_RTF and records its path as the report file.
    ''' </summary>
    Private Sub Text_Abrir_Click(sender As Object, e As RoutedEventArgs) Handles Text_Abrir.Click
        Dim S As New Forms.OpenFileDialog
        Dim W As StreamReader
        Dim Abri As String

        S.Filter = "Texto para Relatório | *.txt"
        S.InitialDirectory = S9_Ambiente.Ambiente.Sistema.StartUpPath
        With S
            If .ShowDialog <> Forms.DialogResult.Cancel AndAlso .FileName <> "" Then
                Caminho_Arquivo = .FileName
                W = New StreamReader(Caminho_Arquivo)
                Abri = ""
                Do While Not W.EndOfStream
                    ' ReadLine drops line breaks, so a file with lines "a" and "b" yields "ab".
                    Abri = Abri & W.ReadLine()
                Loop

                W.Close()
                Controlador.Texto_RTF = Abri
            End If
        End With
    End Sub

#End Region

#Region " Métodos Públicos "
    ''' <summary>
    ''' Kept so repeated clicks reuse the popup instead of stacking copies.
    ''' </summary>
    Private _Ajuda_Rel_Pedido_Forn As Ajuda_Rel_Pedido_Forn

    Private Sub B_Ajuda_Rel_Pedido_Forn_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Rel_Pedido_Forn.MouseUp

        ' A new popup is created only when none exists yet or the previous one reports FECHADO.
        If (_Ajuda_Rel_Pedido_Forn Is Nothing) OrElse (_Ajuda_Rel_Pedido_Forn.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.FECHADO) Then
            _Ajuda_Rel_Pedido_Forn = New Ajuda_Rel_Pedido_Forn()
            _Ajuda_Rel_Pedido_Forn.Mostrar(Me, CType(sender, Object))
        End If

    End Sub

#End Region

End Class
