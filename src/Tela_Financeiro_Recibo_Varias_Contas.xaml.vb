' Lets the user pick a client, a branch and receipt and due date ranges, then generates a receipt
' and opens it in a print screen. The controller holds every filter and is the screen's
' DataContext, so the XAML bindings fill it. Gerar_Recibo reads those filters, and any validation
' exception it throws is sent back to the input that caused it. The client search screen is built
' on the first magnifier click, kept in a field and reused. Its Terminou_Pesquisa event writes the
' chosen client into the controller. Whenever a child screen opens, this screen is resized to the
' child's minimum size, and it shrinks back to the root's minimum size when the child closes.
#Region "Option"
Option Strict On
Option Explicit On
#End Region

#Region "Imports"
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Ambiente
Imports S9_Utilitarios_Dados
Imports S9_Excecao
Imports System.Windows.Controls.Primitives
Imports JaltaRioControls
Imports JaltaRio_Funcoes
#End Region


Public Class Tela_Financeiro_Recibo_Varias_Contas
    Inherits JaltaRioTela_Acoplavel

#Region "Variaveis"
    ''' <summary>
    ''' Identifies this screen when opening help on F1 in the KeyDown handler.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.Tela_Financeiro_Recibo_Varias_Contas
    ''' <summary> Controlador da tela </summary>
    Private Controlador As New Classe_Financeiro_Recibos_Varias_Contas
#End Region

#Region "Inicializadores"
    ''' <summary> Inicializa a tela sem nenhuma configuração a mais </summary>
    Public Sub New()
        InitializeComponent()
        ' The bindings in the XAML read and write the controller's properties, such as client,
        ' dates and Tipo_Efetivacao, which the print handler later uses for the receipt and the
        ' log text.
        Me.DataContext = Controlador
    End Sub
#End Region

#Region "Zoom"
    ''' <summary> Exibe zoom das entidades e das suas subclasses pai </summary>
    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

#End Region

#Region "Imprimir"

    ''' <summary>
    ''' Generates the receipt from the current filters, logs the action, and swaps this screen for
    ''' the receipt print screen. Validation failures end in a dialog that points at the offending
    ''' input.
    ''' </summary>
    Private Sub B_Imprimir_Padrao_Click(sender As Object, e As Windows.RoutedEventArgs) Handles B_Imprimir_Padrao.Click
        ' Stays empty on success; the success path leaves through Exit Sub before the dialog, so
        ' the dialog only appears after an exception.
        Dim Mensagem As String = ""
        ' Default focus target for the dialog, kept when the exception does not name a known
        ' field.
        Dim Controle As Control = B_Imprimir_Padrao
        ' Saved so the window state can be set back after the minimize below, before the error
        ' dialog is shown.
        Dim Estado_Janela_Anterior As WindowState = Janela_Responsavel.WindowState
        Try
            'Está abrindo a tela do windows de imppressao em segundo plano (atras da tela do Janela_responsavel.ClientPrinter.
            '    Minimizar o Janela_Reponsavel , depois retaurar ele!
            Janela_Responsavel.WindowState = WindowState.Minimized
            ' imprimir uma nota relatório padrao
            Dim recibo_imprimir = Controlador.Gerar_Recibo(True)
            ' The print screen receives both the generated receipt and the controller's list of
            ' open accounts.
            Dim tela_imprimir As New Tela_Financeiro_Recibo(recibo_imprimir, Controlador.Lista_Contas_Em_Aberto)
            ' Uses the client key and the two receipt dates formatted as dd/MM/yyyy. The suffix
            ' added next depends on Tipo_Efetivacao.
            Dim texto_log As String = $"Gerou recibo para o cliente {Controlador.Detalhe_Cliente.Valor_Chave} com data com recebimento entre {Format(Controlador.Data_Recebimento_Inicial, "dd/MM/yyyy")} e {Format(Controlador.Data_Recebimento_Final, "dd/MM/yyyy")}"
            ' Exactly one suffix is added for Efetivados, Nao_efetivados or Ambos. Any other value
            ' leaves the text without a suffix.
            If Controlador.Tipo_Efetivacao = Enumerador.Financeiro.Efetivado_Opcoes.Efetivados Then
                texto_log &= " das contas efetivadas"
            ElseIf Controlador.Tipo_Efetivacao = Enumerador.Financeiro.Efetivado_Opcoes.Nao_efetivados Then
                texto_log &= " das contas não efetivadas"
            ElseIf Controlador.Tipo_Efetivacao = Enumerador.Financeiro.Efetivado_Opcoes.Ambos Then
                texto_log &= " de todas as contas"
            End If
            ' The log is written before the print screen is shown, right after Gerar_Recibo
            ' returns without throwing.
            Escrever([Enum].Modulo.Financeiro_Cadastros, [Enum].Telas.Recibo_Varias_Contas, [Enum].Acao_INTERMEDIARIO.Imprimir_Intermediário, texto_log)
            Dim Janela As Window = Janela_Responsavel
            Dim Tela_Atual As FrameworkElement = Me
            ' Animates this screen's height from its current value to the print screen's minimum
            ' height. When done, the callback sets Height explicitly and, if the window is a
            ' JaltaRioJanela_Host, sets its width to the print screen's minimum width.
            Animar_Altura(Tela_Atual, CInt(Tela_Atual.ActualHeight), CInt(tela_imprimir.Altura_Minima), Nothing, 100, 0, Sub()
                                                                                                                              Tela_Atual.Height = tela_imprimir.Altura_Minima
                                                                                                                              If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Width = tela_imprimir.Largura_Minima
                                                                                                                          End Sub, False)

            ' When the width animation ends, the print screen is set to opacity 0 before
            ' Exibir_Tela so it starts invisible. It is then shown inside Tela_Raiz and its own
            ' print button gets focus. The host window's height is matched to the print screen.
            Animar_Largura(Tela_Atual, CInt(Tela_Atual.ActualWidth), CInt(tela_imprimir.Largura_Minima), Nothing, 100, 0, Sub()
                                                                                                                               tela_imprimir.Opacity = 0
                                                                                                                               Exibir_Tela(tela_imprimir, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Sub() tela_imprimir.B_Imprimir_Padrao.Focus(), Nothing, True, Nothing)

                                                                                                                               Tela_Atual.Width = tela_imprimir.Largura_Minima
                                                                                                                               If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Height = tela_imprimir.Altura_Minima
                                                                                                                           End Sub, False)


            ' Closing the print screen animates this screen back to Tela_Raiz's minimum height and
            ' width, undoing the enlargement done above.
            AddHandler tela_imprimir.Fechou_Tela, Sub()
                                                      Animar_Altura(Tela_Atual, CInt(Tela_Atual.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, 100, 0, Sub()
                                                                                                                                                              Tela_Atual.Height = Tela_Raiz.MinHeight
                                                                                                                                                          End Sub, True)

                                                      Animar_Largura(Tela_Atual, CInt(Tela_Atual.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, 100, 0, Sub()
                                                                                                                                                             Tela_Atual.Width = Tela_Raiz.MinWidth
                                                                                                                                                         End Sub, True)

                                                  End Sub

            ' Skips the window-state restore and the dialog at the end, which belong to the
            ' failure path.
            Exit Sub

        Catch ex_campo_obrigatorio_branco As Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Nome_Campo decides which input shows the message and receives focus. For example,
            ' "Data Vencimento Final" marks Data_Vencimento_Fim. Any name not listed leaves
            ' Controle on the print button and sets no field error.
            Mensagem = ex_campo_obrigatorio_branco.Message
            Dim Controle_Origem As String = ex_campo_obrigatorio_branco.Nome_Campo
            Select Case Controle_Origem
                Case "Cliente"
                    Controle = Cliente_Busca
                    Cliente_Busca.Mensagem_Erro = Mensagem
                Case "Data Recebimento Inicial"
                    Controle = Data_Recebimento_Inicio
                    Data_Recebimento_Inicio.Mensagem_Erro = Mensagem
                Case "Data Recebimento Final"
                    Controle = Data_Recebimento_Fim
                    Data_Recebimento_Fim.Mensagem_Erro = Mensagem
                Case "Data Vencimento Inicial"
                    Controle = Data_Vencimento_Inicio
                    Data_Vencimento_Inicio.Mensagem_Erro = Mensagem
                Case "Data Vencimento Final"
                    Controle = Data_Vencimento_Fim
                    Data_Vencimento_Fim.Mensagem_Erro = Mensagem
            End Select
        Catch ex_incorreto As Excecoes.Validacao.Campo_Incorreto
            ' Incorrect-field errors are mapped by range: "Dif Recebimento" flags the receipt
            ' start date and "Dif Vencimento" flags the due start date, never the end dates.
            Mensagem = ex_incorreto.Message
            Dim Controle_Origem As String = ex_incorreto.Nome_Campo
            Select Case Controle_Origem
                Case "Dif Recebimento"
                    Controle = Data_Recebimento_Inicio
                    Data_Recebimento_Inicio.Mensagem_Erro = Mensagem
                Case "Dif Vencimento"
                    Controle = Data_Vencimento_Inicio
                    Data_Vencimento_Inicio.Mensagem_Erro = Mensagem
            End Select
        Catch ex As Exception
            ' Any other exception only supplies the message; focus stays on the print button.
            Mensagem = ex.Message
        End Try
        ' Restores the window state saved before minimizing, so the dialog is shown in the
        ' original window.
        Janela_Responsavel.WindowState = Estado_Janela_Anterior
        ' Shows a small, centered "Atenção" dialog with the message, passing along the control
        ' chosen above.
        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Controle, Nothing, "", TextAlignment.Center, False, True, False)
    End Sub

#End Region

#Region "Componentes Coloridos"

    ''' <summary>
    ''' Opens the client search, creating it on first use and resizing this screen to fit it before
    ''' it appears.
    ''' </summary>
    Private Sub Cliente_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Cliente_Busca.Clicou_Lupa
        ' The search screen is built and configured only once. Later clicks reuse it with whatever
        ' filter and template state it kept.
        If _Pesquisa_Cliente Is Nothing Then
            _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)(
                "Clientes - Busca",
                New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                "Estilo_Expander_Busca_Financeiro",
                "Estilo_Borda_Externa_Financeiro",
                "Nome",
                New CustomerSupplierSearchFilterView(),
                Nothing,
                Nothing,
                False,
                False,
                Nothing,
                "",
                "Últimos Acessados",
                Nothing,
                True,
                Nothing,
                False,
                Ambiente.Versao_Shop.Padrao,
                New Classe_Cli_For(False, False),
                Nothing,
                Nothing,
                "",
                Nothing)
            ' Photo searching is turned on only while the "Busca_Completa_CliFor" template is
            ' active. This handler updates it on template changes, and the next line sets it for
            ' the initial layout.
            AddHandler _Pesquisa_Cliente.Alterou_Template, Sub(send, Nome_Template)
                                                               _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
                                                           End Sub
            _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (_Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor")
            Dim Filtro = _Pesquisa_Cliente.Controlador.Controlador_Filtro
            ' The filter is cleared and then restricted: only the client type stays selected, only
            ' active records are shown, and 3 records are listed per page.
            Filtro.Limpar_Propriedades()
            Filtro.Tipo_Cliente = True
            Filtro.Tipo_Comissionado = False
            Filtro.Tipo_Outros = False
            Filtro.Tipo_Revendedor = False
            Filtro.Tipo_Fornecedor = False
            Filtro.Tipo_Funcionario = False
            Filtro.Ativo = True
            Filtro.Registros_Pagina = 3
            ' Drops only the local reference; the controller keeps its filter.
            Filtro = Nothing
            ' The minimum size is taken from this screen's size at creation time and is not
            ' refreshed on later clicks.
            _Pesquisa_Cliente.MinHeight = Me.ActualHeight
            _Pesquisa_Cliente.MinWidth = Me.ActualWidth
        End If
        Dim Janela As Window = Janela_Responsavel
        Dim Tela_Atual As FrameworkElement = Me
        ' Same resize sequence as printing: the height animation's callback fixes Height and the
        ' host window's width, and the width animation's callback shows the child.
        Animar_Altura(Tela_Atual, CInt(Tela_Atual.ActualHeight), CInt(_Pesquisa_Cliente.Altura_Minima), Nothing, 100, 0, Sub()
                                                                                                                             Tela_Atual.Height = _Pesquisa_Cliente.Altura_Minima
                                                                                                                             If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Width = _Pesquisa_Cliente.Largura_Minima
                                                                                                                         End Sub, False)
        Animar_Largura(Tela_Atual, CInt(Tela_Atual.ActualWidth), CInt(_Pesquisa_Cliente.Largura_Minima), Nothing, 100, 0, Sub()
                                                                                                                              _Pesquisa_Cliente.Opacity = 0
                                                                                                                              ' The text typed in Cliente_Busca becomes the
                                                                                                                              ' initial search text, with 25 top and bottom and 30
                                                                                                                              ' left and right margins. Cliente_Busca and
                                                                                                                              ' Data_Recebimento_Inicio are passed as related
                                                                                                                              ' controls.
                                                                                                                              _Pesquisa_Cliente.Abrir_Selecao(Tela_Raiz, Tela_Em_Si,
                                                                                                                                                              Me.Data_Recebimento_Inicio,
                                                                                                                                                              Me.Cliente_Busca.Text,
                                                                                                                                                              New Thickness With {.Top = 25, .Bottom = 25, .Left = 30, .Right = 30},
                                                                                                                                                              Me.Cliente_Busca,
                                                                                                                                                              False,
                                                                                                                                                              True,
                                                                                                                                                              True,
                                                                                                                                                              True,
                                                                                                                                                              True)
                                                                                                                              ' Exibir is called after opacity is set to 0, so the
                                                                                                                              ' search screen starts invisible.
                                                                                                                              _Pesquisa_Cliente.Exibir(100, 0, Nothing, True)
                                                                                                                              Tela_Atual.Width = _Pesquisa_Cliente.Largura_Minima
                                                                                                                              If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Height = _Pesquisa_Cliente.Altura_Minima
                                                                                                                          End Sub, False)

    End Sub

    ''' <summary>
    ''' Branch selection is delegated to the controller's Detalhe_Filial, starting from
    ''' Filial_Busca's text with "Nome" and "Código" as search fields. No resize animation is used
    ''' here.
    ''' </summary>
    Private Sub Filial_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Filial_Busca.Clicou_Lupa
        With Controlador.Detalhe_Filial
            .Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Me.Cliente_Busca, Nothing, Me.Filial_Busca.Text, Nothing, Nothing, Nothing, "", New String() {"Nome", "Código"}, Nothing, New Thickness, Filial_Busca, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
        End With
    End Sub

    ''' <summary>
    ''' Runs when the client search ends, whether or not a client was chosen.
    ''' </summary>
    Private Sub _Pesquisa_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Cliente.Terminou_Pesquisa
        Dim Janela = Janela_Responsavel
        Dim Tela_Atual = Me
        ' The screen shrinks back to Tela_Raiz's minimum size in every case, before the checks
        ' below, so a cancelled search also restores the layout.
        Animar_Altura(Tela_Atual, CInt(Tela_Atual.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, 100, 0, Sub()
                                                                                                                 Tela_Atual.Height = Tela_Raiz.MinHeight
                                                                                                             End Sub, True)

        Animar_Largura(Tela_Atual, CInt(Tela_Atual.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, 100, 0, Sub()
                                                                                                                Tela_Atual.Width = Tela_Raiz.MinWidth
                                                                                                            End Sub, True)
        ' Either no selection or a cancelled search leaves the controller's current client
        ' untouched.
        If Entidade_Selecionada Is Nothing Then Exit Sub
        If Cancelado Then Exit Sub
        ' The three values are written while Desabilita_Buscas is True, and it is set back to
        ' False only after all three are assigned.
        Controlador.Detalhe_Cliente.Desabilita_Buscas = True
        ' The entity is cast to Cli_For. Ordem goes to Valor_Salvar, Codigo to Valor_Chave (the
        ' key that later appears in the print log), and Nome to Valor_Detalhe.
        Controlador.Detalhe_Cliente.Valor_Salvar = CType(Entidade_Selecionada, Cli_For).Ordem
        Controlador.Detalhe_Cliente.Valor_Chave = CType(Entidade_Selecionada, Cli_For).Codigo
        Controlador.Detalhe_Cliente.Valor_Detalhe = CType(Entidade_Selecionada, Cli_For).Nome
        Controlador.Detalhe_Cliente.Desabilita_Buscas = False
    End Sub
#End Region

#Region "AJUDA"
    ''' <summary>
    ''' Marks the key as handled up front, then un-marks it for anything but F1, so only F1 is
    ''' consumed and other keys keep routing.
    ''' </summary>
    Private Sub Tela_Financeiro_Recibo_Varias_Contas_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True
        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Else
                e.Handled = False
        End Select
    End Sub

#End Region

End Class
