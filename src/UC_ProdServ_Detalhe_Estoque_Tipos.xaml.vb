' A WPF user control that lists one kind of pending stock movement for the product open on the
' parent ProdServStockView. The constructor reads an operation code and picks the header text, the
' export file prefix, which grid columns show and which parent controller collection feeds the
' grid. Exibicao_Detalhes_Produto then adds columns that depend on the product type. Export and
' print reuse the prefix and the parent's product name so file names and print titles match the
' header. Escape or the back button hides the control and hands focus back to the parent's back
' button.
Imports S9_Funcoes
Imports S9_Excecao
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls.Control
Imports S9_Ambiente.Ambiente
Imports S9_Ambiente.Enumerador
Imports JaltaRio_Funcoes
Imports Microsoft.Win32

Public Class UC_ProdServ_Detalhe_Estoque_Tipos

#Region "Variáveis"

    ''' <summary>
    ''' Operation code from the caller, matched against the literals "ENC" and "EXP" or codes from
    ''' Ex_Enumeradores.Ler_Codigo; Exibicao_Detalhes_Produto reads it again to treat "ENC"
    ''' differently for books.
    ''' </summary>
    Private _Tipo_Operacao As String

    ''' <summary>
    ''' Product type code, compared in Exibicao_Detalhes_Produto with the Ler_Codigo values of
    ''' Tipos_Prod_Serv.
    ''' </summary>
    Private _Tipo_Prod_Serv As String

    ''' <summary>
    ''' Set only by the constructor's Select Case; if no case matches it stays empty, so the export
    ''' file name becomes StartUpPath &amp; "\ - " &amp; product &amp; ".xls" and the print title
    ''' starts with " - ".
    ''' </summary>
    Private _Prefixo_Arquivo_Exportacao As String = ""

    ''' <summary>
    ''' Parent screen, used for the product name, the controller collections and permissions, the
    ''' root screen that hosts error dialogs, and the back button that gets focus on close.
    ''' </summary>
    Private _Tela_Pai As ProdServStockView

#End Region


#Region "Inicialização"

    ''' <summary>
    ''' InitializeComponent must run before anything else here, because the named columns and
    ''' Texto_Cabecalho exist only after it. Every matched case sets the visibility of all ten
    ''' movement columns, so no column keeps its XAML state by accident.
    ''' </summary>
    Public Sub New(ByVal Tipo_Prod_Serv As String, ByVal Tipo_Operacao As String, ByVal Tela_Pai As ProdServStockView)

        ' Esta chamada é requerida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        _Tipo_Operacao = Tipo_Operacao

        _Tipo_Prod_Serv = Tipo_Prod_Serv

        _Tela_Pai = Tela_Pai

        ' The product name is read once for the header, while export and print read
        ' Nome_Prod_Serv.Text again at click time.
        Dim Produto As String = Tela_Pai.Nome_Prod_Serv.Text

        ' VB tests the Case expressions in order and runs only the first match; with no match the
        ' header, ItemsSource and the XAML column states stay as they were.
        Select Case Tipo_Operacao

            Case "ENC" 'Encomenda

                _Prefixo_Arquivo_Exportacao = "Encomendas"

                Texto_Cabecalho.Text = Produto & " - Encomendas"

                Coluna_Cliente.Visibility = Windows.Visibility.Visible

                Coluna_Qtde.Visibility = Windows.Visibility.Visible

                Coluna_Data.Visibility = Windows.Visibility.Visible

                Coluna_Situacao.Visibility = Windows.Visibility.Visible

                Coluna_Pedido.Visibility = Windows.Visibility.Hidden

                Coluna_Previsao_Receb.Visibility = Windows.Visibility.Hidden

                Coluna_Prox_Acerto.Visibility = Windows.Visibility.Hidden

                Coluna_Saldo.Visibility = Windows.Visibility.Hidden

                Coluna_Sequencia.Visibility = Windows.Visibility.Visible

                Coluna_Observacao.Visibility = Windows.Visibility.Hidden

                ' Only this case binds the grid to the order collection; the other cases use
                ' Controlador_Movimentos, or Lista_Consignacoes for loans.
                Grid_Estoque.ItemsSource = Tela_Pai.Controlador.Controlador_Movimento_Encomendas

            ' For purchase orders the client column is relabelled "Fornecedor", and whether it
            ' shows depends on the MOSTRAR_FORNECEDOR_COMPRA permission of the parent's
            ' controller.
            Case Ex_Enumeradores.Ler_Codigo(Operacao_Entrada.Pedido_Compra)

                _Prefixo_Arquivo_Exportacao = "Pedidos de Compra Pendentes"

                Texto_Cabecalho.Text = Produto & " - Pedidos de Compra Pendentes"

                'Controle (Outras)
                Coluna_Cliente.Header = "Fornecedor"

                If Tela_Pai.Controlador.Controlador_Permissoes.MOSTRAR_FORNECEDOR_COMPRA Then

                    Coluna_Cliente.Visibility = Windows.Visibility.Visible

                Else

                    Coluna_Cliente.Visibility = Windows.Visibility.Hidden

                End If


                Coluna_Qtde.Visibility = Windows.Visibility.Visible

                Coluna_Data.Visibility = Windows.Visibility.Visible

                Coluna_Situacao.Visibility = Windows.Visibility.Hidden

                Coluna_Pedido.Visibility = Windows.Visibility.Visible

                Coluna_Previsao_Receb.Visibility = Windows.Visibility.Visible

                Coluna_Prox_Acerto.Visibility = Windows.Visibility.Hidden

                Coluna_Saldo.Visibility = Windows.Visibility.Hidden

                Coluna_Sequencia.Visibility = Windows.Visibility.Visible

                Coluna_Observacao.Visibility = Windows.Visibility.Hidden

                ' Purchase orders show order number and expected receipt date, but not situation
                ' or balance.
                Grid_Estoque.ItemsSource = Tela_Pai.Controlador.Controlador_Movimentos

            ' Sales orders show Saldo in place of Qtde. Saldo is also given export and print
            ' metadata: caption "Saldo", property "Saldo_Quantidade" and width "10".
            Case Ex_Enumeradores.Ler_Codigo(Operacao_Saida.Pedido_Venda)

                _Prefixo_Arquivo_Exportacao = "Pedidos de Venda Pendentes"

                Texto_Cabecalho.Text = Produto & " - Pedidos de Venda Pendentes"

                'Controle (Outras), essa tela é especial, pq inverte uns header.
                Coluna_Cliente.Header = "Fornecedor"

                Coluna_Cliente.Visibility = Windows.Visibility.Visible

                Coluna_Qtde.Visibility = Windows.Visibility.Hidden

                Coluna_Data.Visibility = Windows.Visibility.Visible

                Coluna_Situacao.Visibility = Windows.Visibility.Hidden

                Coluna_Pedido.Visibility = Windows.Visibility.Hidden

                Coluna_Previsao_Receb.Visibility = Windows.Visibility.Hidden

                Coluna_Prox_Acerto.Visibility = Windows.Visibility.Hidden

                Coluna_Saldo.Visibility = Windows.Visibility.Visible

                'Nomeando
                JaltaRioControls.JaltaRioDataGridInformacoes_Exportacao_Impressao.SetCabecalho(Coluna_Saldo, "Saldo")

                JaltaRioControls.JaltaRioDataGridInformacoes_Exportacao_Impressao.SetPropriedade_Exportacao(Coluna_Saldo, "Saldo_Quantidade")

                JaltaRioControls.JaltaRioDataGridInformacoes_Exportacao_Impressao.SetWidth(Coluna_Saldo, "10")

                Coluna_Sequencia.Visibility = Windows.Visibility.Visible

                Coluna_Observacao.Visibility = Windows.Visibility.Hidden

                Grid_Estoque.ItemsSource = Tela_Pai.Controlador.Controlador_Movimentos

            ' Reservations show quantity and date plus Observacao, whose export metadata is set to
            ' caption "Observação" and property "Observacao".
            Case Ex_Enumeradores.Ler_Codigo(Operacao_Saida.Reserva)

                _Prefixo_Arquivo_Exportacao = "Reservas"

                Texto_Cabecalho.Text = Produto & " - Reservas"

                'Controle (Outras)
                Coluna_Cliente.Visibility = Windows.Visibility.Visible

                Coluna_Qtde.Visibility = Windows.Visibility.Visible

                Coluna_Data.Visibility = Windows.Visibility.Visible

                Coluna_Situacao.Visibility = Windows.Visibility.Hidden

                Coluna_Pedido.Visibility = Windows.Visibility.Hidden

                Coluna_Previsao_Receb.Visibility = Windows.Visibility.Hidden

                Coluna_Prox_Acerto.Visibility = Windows.Visibility.Hidden

                Coluna_Saldo.Visibility = Windows.Visibility.Hidden

                Coluna_Sequencia.Visibility = Windows.Visibility.Visible

                Coluna_Observacao.Visibility = Windows.Visibility.Visible

                'Nomeando
                JaltaRioControls.JaltaRioDataGridInformacoes_Exportacao_Impressao.SetCabecalho(Coluna_Observacao, "Observação")

                JaltaRioControls.JaltaRioDataGridInformacoes_Exportacao_Impressao.SetPropriedade_Exportacao(Coluna_Observacao, "Observacao")

                JaltaRioControls.JaltaRioDataGridInformacoes_Exportacao_Impressao.SetWidth(Coluna_Observacao, "10")

                Grid_Estoque.ItemsSource = Tela_Pai.Controlador.Controlador_Movimentos

            ' Both loan cases bind to Lista_Consignacoes and show the next settlement and balance
            ' columns instead of quantity and date. They differ only in prefix and header text.
            Case Ex_Enumeradores.Ler_Codigo(Operacao_Entrada.Emprestimo)

                _Prefixo_Arquivo_Exportacao = "Empréstimos de Entrada"

                Texto_Cabecalho.Text = Produto & " - Empréstimos de Entrada"

                'Controle (Outras)
                Coluna_Cliente.Visibility = Windows.Visibility.Visible

                Coluna_Qtde.Visibility = Windows.Visibility.Hidden

                Coluna_Data.Visibility = Windows.Visibility.Hidden

                Coluna_Situacao.Visibility = Windows.Visibility.Hidden

                Coluna_Pedido.Visibility = Windows.Visibility.Hidden

                Coluna_Previsao_Receb.Visibility = Windows.Visibility.Hidden

                Coluna_Prox_Acerto.Visibility = Windows.Visibility.Visible

                Coluna_Saldo.Visibility = Windows.Visibility.Visible

                Coluna_Sequencia.Visibility = Windows.Visibility.Visible

                Coluna_Observacao.Visibility = Windows.Visibility.Hidden

                Grid_Estoque.ItemsSource = Tela_Pai.Controlador.Lista_Consignacoes

            Case Ex_Enumeradores.Ler_Codigo(Operacao_Saida.Emprestimo)

                _Prefixo_Arquivo_Exportacao = "Empréstimos de Saída"

                Texto_Cabecalho.Text = Produto & " - Empréstimos de Saída"

                'Controle (Outras)
                Coluna_Cliente.Visibility = Windows.Visibility.Visible

                Coluna_Qtde.Visibility = Windows.Visibility.Hidden

                Coluna_Data.Visibility = Windows.Visibility.Hidden

                Coluna_Situacao.Visibility = Windows.Visibility.Hidden

                Coluna_Pedido.Visibility = Windows.Visibility.Hidden

                Coluna_Previsao_Receb.Visibility = Windows.Visibility.Hidden

                Coluna_Prox_Acerto.Visibility = Windows.Visibility.Visible

                Coluna_Saldo.Visibility = Windows.Visibility.Visible

                Coluna_Sequencia.Visibility = Windows.Visibility.Visible

                Coluna_Observacao.Visibility = Windows.Visibility.Hidden

                Grid_Estoque.ItemsSource = Tela_Pai.Controlador.Lista_Consignacoes

            ' Future delivery is the only case that clears the export captions of the hidden Qtde
            ' and Data columns. Saldo gets the same metadata as in the sales order case.
            Case Ex_Enumeradores.Ler_Codigo(Operacao_Saida.Entrega_Futura)

                _Prefixo_Arquivo_Exportacao = "Entrega Futura"

                Texto_Cabecalho.Text = Produto & " - Entrega Futura"

                Coluna_Cliente.Visibility = Windows.Visibility.Visible

                Coluna_Qtde.Visibility = Windows.Visibility.Hidden

                JaltaRioControls.JaltaRioDataGridInformacoes_Exportacao_Impressao.SetCabecalho(Coluna_Qtde, "")

                Coluna_Data.Visibility = Windows.Visibility.Hidden

                JaltaRioControls.JaltaRioDataGridInformacoes_Exportacao_Impressao.SetCabecalho(Coluna_Data, "")

                Coluna_Situacao.Visibility = Windows.Visibility.Hidden

                Coluna_Pedido.Visibility = Windows.Visibility.Hidden

                Coluna_Previsao_Receb.Visibility = Windows.Visibility.Hidden

                Coluna_Prox_Acerto.Visibility = Windows.Visibility.Hidden

                Coluna_Saldo.Visibility = Windows.Visibility.Visible

                JaltaRioControls.JaltaRioDataGridInformacoes_Exportacao_Impressao.SetCabecalho(Coluna_Saldo, "Saldo")

                JaltaRioControls.JaltaRioDataGridInformacoes_Exportacao_Impressao.SetPropriedade_Exportacao(Coluna_Saldo, "Saldo_Quantidade")

                JaltaRioControls.JaltaRioDataGridInformacoes_Exportacao_Impressao.SetWidth(Coluna_Saldo, "10")

                Coluna_Sequencia.Visibility = Windows.Visibility.Visible

                Coluna_Observacao.Visibility = Windows.Visibility.Hidden

                Grid_Estoque.ItemsSource = Tela_Pai.Controlador.Controlador_Movimentos

            ' Shipping keeps only client, sequence and Observacao visible among the ten columns,
            ' with the same Observacao metadata as reservations.
            Case "EXP" 'Expedição

                _Prefixo_Arquivo_Exportacao = "Expedição-Entrega"

                Texto_Cabecalho.Text = Produto & " - Expedição/Entrega"

                Coluna_Cliente.Visibility = Windows.Visibility.Visible

                Coluna_Qtde.Visibility = Windows.Visibility.Hidden

                Coluna_Data.Visibility = Windows.Visibility.Hidden

                Coluna_Situacao.Visibility = Windows.Visibility.Hidden

                Coluna_Pedido.Visibility = Windows.Visibility.Hidden

                Coluna_Previsao_Receb.Visibility = Windows.Visibility.Hidden

                Coluna_Prox_Acerto.Visibility = Windows.Visibility.Hidden

                Coluna_Saldo.Visibility = Windows.Visibility.Hidden

                Coluna_Sequencia.Visibility = Windows.Visibility.Visible

                Coluna_Observacao.Visibility = Windows.Visibility.Visible

                'Nomeando
                JaltaRioControls.JaltaRioDataGridInformacoes_Exportacao_Impressao.SetCabecalho(Coluna_Observacao, "Observação")

                JaltaRioControls.JaltaRioDataGridInformacoes_Exportacao_Impressao.SetPropriedade_Exportacao(Coluna_Observacao, "Observacao")

                JaltaRioControls.JaltaRioDataGridInformacoes_Exportacao_Impressao.SetWidth(Coluna_Observacao, "10")

                Grid_Estoque.ItemsSource = Tela_Pai.Controlador.Controlador_Movimentos

        End Select

        'Capacidade de mostrar mais informações com relação ao produto
        Exibicao_Detalhes_Produto()


    End Sub


    ''' <summary>
    ''' Runs after the constructor's Select Case. It first hides size, colour and edition, so any
    ''' product type not listed below shows none of them. Clothing then shows size and colour, and
    ''' books show edition, each with its export caption, property and width.
    ''' </summary>
    Private Sub Exibicao_Detalhes_Produto()

        Coluna_Tamanho.Visibility = Windows.Visibility.Hidden

        Coluna_Cor.Visibility = Windows.Visibility.Hidden

        Coluna_Edicao.Visibility = Windows.Visibility.Hidden



        Select Case _Tipo_Prod_Serv

            Case Ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Roupa)

                Coluna_Tamanho.Visibility = Windows.Visibility.Visible

                JaltaRioControls.JaltaRioDataGridInformacoes_Exportacao_Impressao.SetCabecalho(Coluna_Tamanho, "Tamanho")

                JaltaRioControls.JaltaRioDataGridInformacoes_Exportacao_Impressao.SetPropriedade_Exportacao(Coluna_Tamanho, "Codigo_Nome_Tamanho")

                JaltaRioControls.JaltaRioDataGridInformacoes_Exportacao_Impressao.SetWidth(Coluna_Tamanho, 10)

                Coluna_Cor.Visibility = Windows.Visibility.Visible

                JaltaRioControls.JaltaRioDataGridInformacoes_Exportacao_Impressao.SetCabecalho(Coluna_Cor, "Cor")

                JaltaRioControls.JaltaRioDataGridInformacoes_Exportacao_Impressao.SetPropriedade_Exportacao(Coluna_Cor, "Codigo_Nome_Cor")

                JaltaRioControls.JaltaRioDataGridInformacoes_Exportacao_Impressao.SetWidth(Coluna_Cor, 10)

            Case Ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Livro)

                Coluna_Edicao.Visibility = Windows.Visibility.Visible

                ' For orders ("ENC") the edition column is still shown, but its export caption,
                ' property and width are not set here.
                If _Tipo_Operacao <> "ENC" Then

                    JaltaRioControls.JaltaRioDataGridInformacoes_Exportacao_Impressao.SetCabecalho(Coluna_Edicao, "Edição")

                    JaltaRioControls.JaltaRioDataGridInformacoes_Exportacao_Impressao.SetPropriedade_Exportacao(Coluna_Edicao, "Codigo_Nome_Edicao")

                    JaltaRioControls.JaltaRioDataGridInformacoes_Exportacao_Impressao.SetWidth(Coluna_Edicao, 10)

                End If

        End Select

    End Sub

#End Region


#Region "Tratamento Teclas"
    ''' <summary>
    ''' Responsável pelo tratamento das teclas digitadas e seus respectivos controles. 
    ''' </summary>
    Private Sub UC_ProdServ_Detalhe_Estoque_Tipos_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled first and released again only for keys other than Escape, so
        ' Escape stops here even when B_Voltar is disabled, while other keys keep routing.
        e.Handled = True

        Select Case e.Key
            Case Key.Escape
                ' Reuses the click handler directly; it takes no parameters, so it can be called
                ' without sender or event arguments.
                If B_Voltar.IsEnabled Then B_Voltar_Click()

            Case Else
                e.Handled = False

        End Select
    End Sub
#End Region

#Region "Loaded"
    ''' <summary>
    ''' Ao Carregar o Usercontrol
    ''' </summary>
    Private Sub UC_ProdServ_Detalhe_Estoque_Tipos_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' Focusing a button inside the control puts keyboard focus within it, so KeyDown events,
        ' Escape included, bubble up to the handler above.
        B_Exportar.Focus()

    End Sub
#End Region

#Region "Ações Botões"

    ''' <summary>
    ''' Hides this control through Ocultar_Tela and passes a callback that moves focus to the
    ''' parent's B_Voltar, so keyboard use continues on the parent screen.
    ''' </summary>
    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        Ocultar_Tela(Me, 300, 0, True, Sub() _Tela_Pai.B_Voltar.Focus(), False, Nothing)

    End Sub


    ''' <summary>
    ''' The suggested file name joins the startup path, the prefix and the product name. For
    ''' example, prefix "Reservas" and product "Camisa" give StartUpPath\Reservas - Camisa.xls.
    ''' </summary>
    Private Sub B_Exportar_Click(sender As Object, e As RoutedEventArgs) Handles B_Exportar.Click
        Dim Caminho_Arquivo As String = ""
        Dim Arquivo_Exportacao As SaveFileDialog

        'Exportando o Grid
        Arquivo_Exportacao = New SaveFileDialog() With {
                                                        .InitialDirectory = Sistema.StartUpPath,
                                                        .FileName = Sistema.StartUpPath & "\" & _Prefixo_Arquivo_Exportacao & " - " & _Tela_Pai.Nome_Prod_Serv.Text & ".xls",
                                                        .Filter = "XLS (*.xls) | *.xls"}

        ' ShowDialog returns a nullable Boolean; cancelling gives False, so nothing is exported,
        ' and the empty-name check guards the path passed to Exportar.
        If Arquivo_Exportacao.ShowDialog() AndAlso Not String.IsNullOrEmpty(Arquivo_Exportacao.FileName) Then
            Caminho_Arquivo = Arquivo_Exportacao.FileName
            Try
                ' The grid writes its rows in Excel format, using the column export metadata set
                ' in the constructor and in Exibicao_Detalhes_Produto.
                Grid_Estoque.Exportar(JaltaRioControls.JaltaRioDataGrid.Formato_Exportacao.Excel, Caminho_Arquivo)

            Catch ex As Exception

                ' Any export exception is shown by message in a small modal dialog over the
                ' parent's Tela_Raiz, with B_Exportar passed as the control to return to.
                Dialogo.Exibir(_Tela_Pai.Tela_Raiz, Me.Tela_Em_Si_Detalhe_Tipo, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Exportar, Nothing, "", TextAlignment.Center, False, True, False)

            End Try
        End If

    End Sub


    Private Sub B_Imprimir_Click(sender As Object, e As RoutedEventArgs) Handles B_Imprimir.Click

        Try
            ' The print title is the same "prefix - product" text as the export file name without
            ' its extension, and the page is set to portrait through the ActiveReports orientation
            ' enum.
            Grid_Estoque.Imprimir(_Prefixo_Arquivo_Exportacao & " - " & _Tela_Pai.Nome_Prod_Serv.Text, "", GrapeCity.ActiveReports.Document.Section.PageOrientation.Portrait, "", Nothing, Nothing)

        Catch ex As Exception

            ' Print errors are shown in the same dialog as export errors, with focus back on
            ' B_Imprimir.
            Dialogo.Exibir(_Tela_Pai.Tela_Raiz, Me.Tela_Em_Si_Detalhe_Tipo, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Imprimir, Nothing, "", TextAlignment.Center, False, True, False)

        End Try

    End Sub

#End Region


End Class
