' Screen for issuing bank slips (boletos) and booklets (carnês), with its fields bound to a
' controller that is built for the screen type and holds the branch, client and bank-account
' lookups. The branch and account lookups are delegated to the controller. The client lookup
' resizes this screen with animations to fit a search screen, and restores the size when the
' search ends. Printing starts from the button or Ctrl+P. In slip mode the slips are generated at
' once; otherwise a print-layout picker opens first, and the chosen layout drives carnê
' generation.
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Excecao
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports System.Data.SqlClient
Imports System.Data.Entity
Imports System.Threading.Tasks
Imports System.Drawing
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class Tela_Emissao_Boletos_Carnes
    Inherits JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Built once per screen type in the constructor and used as DataContext, so bindings and every
    ''' handler below share its filters and results.
    ''' </summary>
    Private _Controlador As Classe_Emissao_Boletos_Carnes_Relatorio


    ''' <summary>
    ''' WithEvents lets the Terminou_Pesquisa handler follow each new instance assigned on every
    ''' lookup click.
    ''' </summary>
    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    Private Tempo As Decimal = 100


    Public Sub New(Tipo_Tela As Tipo_Tela_Emissao_Boleto_Carne)

        ' Esta chamada é necessária pelo Windows Form Designer.
        InitializeComponent()
        ' Adicione quaisquer inicializações após a chamada InitializeComponent().

        _Controlador = New Classe_Emissao_Boletos_Carnes_Relatorio(Tipo_Tela)
        DataContext = _Controlador

    End Sub

#Region " Filial "


    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Filial.Clicou_Lupa
        ' Opens the branch search with Text_Filial's current text as the search term and the
        ' Financeiro border style; the result is kept in the controller's Detalhe_Filial.
        _Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Text_Cliente, Nothing, Text_Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing,
         New Thickness(10, 40, 10, 40),
         Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")

    End Sub

#End Region

#Region " Cliente "


    Private Sub Text_Cliente_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Cliente.Clicou_Lupa


        ' A fresh search screen on each click, with three templates (simple, medium, full) and the
        ' customer/supplier filter view.
        _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Clientes - Busca", {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro", "Nome", New CustomerSupplierSearchFilterView(), Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Shop9, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        ' Photos are searched only while the full template is shown, and this is re-evaluated
        ' whenever the user switches template.
        AddHandler _Pesquisa_Cliente.Alterou_Template, Sub(send As Object, Nome_Template As String) _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")

        ' Same rule applied to the template the search opens with, since no template-change event
        ' fires for it.
        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (_Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor")

        ' Control handed to the search as the previous field: Data_De normally, Text_Conta on the
        ' accounts slip screen.
        Dim Sender_Data As Object = Data_De 'Passagem de focus para o campo anterior
        If Me._Controlador.Tipo_Tela = Tipo_Tela_Emissao_Boleto_Carne.Tela_Boletos_Contas Then
            Sender_Data = Text_Conta
        End If

        ' Filters are reset first so earlier searches leave nothing behind, then narrowed to
        ' active clients only, three records per page.
        With _Pesquisa_Cliente.Controlador.Controlador_Filtro
            .Limpar_Propriedades() 'reinicia os valores para o padrao
            .Tipo_Cliente = True
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = False
            .Tipo_Funcionario = False
            .Todos_Ativo_Inativo = False 'chama a pesquisa apenas com os ativos
            .Ativo = True  'chama a pesquisa apenas com os ativos
            .Registros_Pagina = 3
        End With

        Dim Janela As Window = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me

        ' Height animates from its current value to the search's minimum; the callback fixes the
        ' final height and widens the window only when it is a JaltaRioJanela_Host.
        Modulo_Animacoes.Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(_Pesquisa_Cliente.Altura_Minima), Nothing, 100, 0,
            Sub()
                Elemento.Height = _Pesquisa_Cliente.Altura_Minima
                ' The window itself is resized only when it is a JaltaRioJanela_Host.
                If TypeOf Janela Is JaltaRioJanela_Host Then
                    Janela.Width = _Pesquisa_Cliente.Largura_Minima
                End If
            End Sub, False)

        ' The search is opened only in the width animation's callback, starting at opacity 0 and
        ' then shown with Exibir, so it appears after the screen has grown.
        Modulo_Animacoes.Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(_Pesquisa_Cliente.Largura_Minima), Nothing, 100, 0,
            Sub()
                _Pesquisa_Cliente.Opacity = 0
                _Pesquisa_Cliente.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, CType(Sender_Data, Control), Text_Cliente.Text, New Thickness(10, 50, 10, 50), Text_Cliente, False, Botoes_Controle_Tela.Mostrar_Chanfro, True, True, True)
                _Pesquisa_Cliente.Exibir(100, 0, Nothing, True)
                Elemento.Width = _Pesquisa_Cliente.Largura_Minima
                If TypeOf Janela Is JaltaRioJanela_Host Then
                    Janela.Height = _Pesquisa_Cliente.Altura_Minima
                End If
            End Sub, False)


    End Sub


    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Cliente.Terminou_Pesquisa

        Dim Janela As Window = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me

        ' Size is restored to Tela_Raiz's minimums before the result is checked, so the screen
        ' shrinks back even when nothing was picked.
        Modulo_Animacoes.Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, 100, 0, Sub() Elemento.Height = Tela_Raiz.MinHeight, True)
        Modulo_Animacoes.Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, 100, 0, Sub() Elemento.Width = Tela_Raiz.MinWidth, True)

        ' With no selection, or a cancelled search, the controller's client stays as it was.
        If Entidade_Selecionada Is Nothing Then
            Exit Sub
        End If

        If Cancelado = True Then
            Exit Sub
        End If

        With _Controlador

            ' Code is the key, Nome the displayed text and Ordem the value stored.
            .Detalhe_Cliente.Valor_Chave = Entidade_Selecionada.Codigo
            .Detalhe_Cliente.Valor_Detalhe = Entidade_Selecionada.Nome
            .Detalhe_Cliente.Valor_Salvar = Entidade_Selecionada.Ordem

        End With

    End Sub

#End Region

#Region " Conta Bancária "


    Private Sub Text_Conta_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Conta.Clicou_Lupa
        _Controlador.Detalhe_Conta_Bancaria.Selecionar(Tela_Raiz, Tela_Em_Si, "Contas Bancárias - Busca", Data_De, Nothing, Text_Conta.Text, Nothing, Nothing, Nothing, "",
                Nothing, Nothing,
                New Thickness(10, 50, 10, 50),
                Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")

    End Sub

#End Region

#Region " KeyDown "


    Private Sub Tela_Emissao_Boletos_Carnes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front and released in Case Else and for P without Ctrl, so
        ' Ctrl+P and Escape never reach other handlers.
        e.Handled = True

        ' Ctrl is read from the primary keyboard's modifiers; other modifiers held with it still
        ' count.
        Dim Outras_Teclas As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key

            Case Key.P

                If Outras_Teclas = True Then
                    ' Ctrl+P prints only when the button is enabled, taking the same path as a
                    ' click.
                    If btnImprimir.IsEnabled Then
                        btnImprimir_Click()
                    End If
                Else
                    e.Handled = False
                End If

            Case Key.Escape

                ' Escape closes the screen through its control buttons.
                Botoes_Controle_Tela.Fechar()

            Case Else

                e.Handled = False

        End Select

    End Sub

#End Region

#Region " Loaded "


    Private Sub Tela_Emissao_Boletos_Carnes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local persists across calls on this instance, so focus goes to Text_Filial only
        ' on the first Loaded, not when the screen is reattached.
        Static _focusApplied As Boolean = False

        If _focusApplied Then
            Exit Sub
        End If
        _focusApplied = True

        'Define o Focus
        Text_Filial.Focus()
    End Sub

#End Region

#Region " Imprimir Customizado ( Boleto e Carné )"

    Private Async Sub btnImprimir_Click() Handles btnImprimir.Click
        Await Impressao_Boleto()
    End Sub


    Private Async Function Impressao_Boleto() As Task

        ' The boletos of accounts print at once; the carnês are printed after their layout is chosen.
        If _Controlador.Emissao_Boleto Then
            ' Slip mode skips the layout picker and generates directly.
            Await Impressao_Carne()
            Exit Function
        End If

        ' Opens the layout picker; printing continues only when it raises Selecionou_Entidade.
        Busca_Basico_Carne.Iniciar_Selecao(Of Classe_Busca_Basico_Carne)(Tela_Em_Si, Tela_Raiz, False, Botoes_Controle_Tela.Mostrar_Chanfro, False, True, True)

        ' Removing before adding keeps one subscription when printing is started repeatedly.
        RemoveHandler Busca_Basico_Carne.Selecionou_Entidade, AddressOf Busca_Basico_Carne_Selecionou_Entidade
        AddHandler Busca_Basico_Carne.Selecionou_Entidade, AddressOf Busca_Basico_Carne_Selecionou_Entidade


    End Function

    ''' <summary>The slips of the accounts the filters list (as booklets on the carnês screen), with the accounts refused shown.</summary>
    Private Async Function Impressao_Carne() As Task
        Dim Erros As New List(Of String)
        Await Gerar_Boletos_Contas(Erros)
        ' The message appears only when at least one account was refused or failed.
        If Erros.Count > 0 Then Await Aguarde.Show("Atenção", "Ocorreram os seguintes erros:" & vbNewLine & vbNewLine & String.Join(vbNewLine, Erros))
    End Function

    ''' <summary>
    ''' The slips of the accounts the filters list (Contas_Emitir), as a booklet on the carnês screen: generated
    ''' (Classe_Gera_Boletos.Gerar_Boletos) with the screen's text and opened; the accounts refused go to Erros.
    ''' </summary>
    Private Async Function Gerar_Boletos_Contas(Erros As List(Of String)) As Task
        ' Accounts are queried off the UI thread; an empty list becomes an error message and
        ' nothing is generated.
        Dim Contas = Await Task.Run(Function() _Controlador.Contas_Emitir())
        If Contas.Count = 0 Then
            Erros.Add("Nenhuma conta em aberto foi encontrada.")
            Exit Function
        End If
        ' Refused accounts reported by the generator are appended to Erros through this callback.
        Dim Gerador As New Classe_Gera_Boletos(Sub(Recusadas) Erros.AddRange(Recusadas), Nothing, Nothing)
        ' Booklet format whenever the screen is not in slip mode, which also picks the origin
        ' passed to Gerar_Boletos.
        Gerador.Carne = Not _Controlador.Emissao_Boleto
        Dim Texto = _Controlador.Texto_Boletos
        Await Task.Run(Sub() Gerador.Gerar_Boletos(Contas, If(Gerador.Carne, Enumerador.Financeiro.Tela_De_Origem.Cadastro_Carnes, Enumerador.Financeiro.Tela_De_Origem.Contas_A_Receber), Texto))
        ' With nothing processed, no remittance is written and nothing opens.
        If Gerador.Processados.Count = 0 Then Exit Function
        ' The slips' CNAB records go in their bank accounts' remittance files.
        Try
            ' A remittance failure is recorded in Erros and does not stop the generated slips from
            ' being opened.
            Await Task.Run(Sub() Gerador.Gravar_Remessa())
        Catch ex As Exception
            Erros.Add("Remessa CNAB: " & ex.Message)
        End Try
        Gerador.Abrir_Boletos()
    End Function


    Private Sub Busca_Basico_Carne_Selecionou_Entidade(Entidades_Selecionadas As List(Of Layout_Impressao))

        If Entidades_Selecionadas Is Nothing Then
            Exit Sub
        End If

        ' Only the first selected layout is used; format "M" marks a matrix layout.
        Dim Entidade_Selecionada As Layout_Impressao = Entidades_Selecionadas.FirstOrDefault

        If Entidade_Selecionada IsNot Nothing Then
            Impressao_Carne_Customizada(Entidade_Selecionada.Ordem, Entidade_Selecionada.Formato_Layout = "M")
        End If

    End Sub

    Private Async Sub Impressao_Carne_Customizada(Ordem_Layout As Integer, Optional Carne_Matricial As Boolean = False)

        ' Layout-driven printing acts only on the receivable-instalments carnê screen; other types
        ' do nothing here.
        If _Controlador.Tipo_Tela = Tipo_Tela_Emissao_Boleto_Carne.Tela_Carne_Parcelas_Receber Then

            Dim Erros_Anteriores As New List(Of String)

            Try


                ' The carnês print in the booklet layout the library holds, the same on a matrix printer.
                If Carne_Matricial Then

                    ' The matrix path reports its own errors through Impressao_Carne.
                    Await Impressao_Carne()

                Else

                    Await Gerar_Boletos_Contas(Erros_Anteriores)

                    Dim Contador As Integer = 0

                    For Each Carne In _Controlador.Lista_Carnes

                        Contador += 1


                    Next

                    ' Refused accounts are listed one per line in a single dialog after
                    ' generation.
                    If Erros_Anteriores.Count > 0 Then

                        Dim Msg = "Ocorreram os seguintes erros:" & vbNewLine + vbNewLine
                        Msg += String.Join(vbNewLine, Erros_Anteriores)

                        Dim Resultado = Await Aguarde.Show("Atenção", Msg)


                    End If


                    ' After printing, the Ate filter takes the controller's Codigo_Carne_Ate
                    ' value.
                    _Controlador.Ate = _Controlador.Codigo_Carne_Ate

                End If

            Catch ex As Exception

                ' Any failure is reported with the screen type attached, marked for reporting.
                Exibir_Excecao(New Excecao With {
                                .Excecao = ex,
                                .Relatorio = True,
                                .Propriedades = New List(Of KeyValuePair(Of String, Object))(New KeyValuePair(Of String, Object)() {
                                                                                                    New KeyValuePair(Of String, Object)("_Controlador.Tipo_Tela", _Controlador.Tipo_Tela)
                                                             })
                              })

            End Try

        End If



    End Sub

#Region " Texto Complementar "


    Private Sub B_Ajuda_80_Carnes_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_80_Carnes.MouseUp
        ' The Static popup lives per instance; a new one is shown only when none exists or the
        ' last was closed, so repeated clicks don't stack popups.
        Static _helpPopup As Ajuda_Imprimir_80_Carnes

        If _helpPopup Is Nothing OrElse _helpPopup.Situacao = JaltaRioPopup_Situacao.Fechado Then

            _helpPopup = New Ajuda_Imprimir_80_Carnes
            _helpPopup.Mostrar(Me, B_Ajuda_80_Carnes, Nothing)

        End If

    End Sub


    Private Sub Text_Complementar_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Text_Complementar.PreviewKeyDown

        If e.Key = Key.Enter Then
            ' Enter is swallowed once the text has more than three lines. With three lines Enter
            ' still adds a fourth, and wrapped lines count toward LineCount.
            If Text_Complementar.LineCount > 3 Then
                e.Handled = True
            End If
        End If

    End Sub

#End Region

#End Region
End Class
