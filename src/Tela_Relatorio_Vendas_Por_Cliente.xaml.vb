' Collects the filters for a sales-by-customer report on a dockable WPF screen and hands them to
' its controller, which is also the DataContext, so the XAML bindings and this code work on the
' same state. Printing, by the button or Ctrl+P, shows a wait overlay and calls
' Pesquisa_Vendas_Cliente. A validation exception marks and focuses the field it names. On success
' the overlay stays up until the controller raises Pesquisa_Concluida, whose handler hides it and
' opens the report. The customer, two seller and commissioned lookups each build a new search
' panel, preset its filter and animate the screen to the panel's size. When the search ends, the
' screen animates back to Tela_Raiz's minimum size and the chosen record's order, code and name
' are copied into the matching controller detail.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports S9_Classes
Imports S9_Classe_Dados.S9DbContext
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Funcoes
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Funcoes.Animacoes
Imports S9_Excecao
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Classe_Dados.Util.Log
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente

Public Class Tela_Relatorio_Vendas_Por_Cliente
    Inherits JaltaRioTela_Acoplavel

#Region "Variáveis e Propriedades"

    '----------------Animações de tempo-ms---------------
    Private Tempo As Decimal = 100
    '----------------------------------------------------

#Region "Controlador"

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on Pesquisa_Concluida can bind to it. It is
    ''' created by the field initializer, so it exists before the constructor assigns it to
    ''' DataContext.
    ''' </summary>
    Private WithEvents _Controlador As New Classe_Vendas_Por_Cliente_Relatorio

    Public ReadOnly Property Controlador As Classe_Vendas_Por_Cliente_Relatorio
        Get
            Return _Controlador
        End Get
    End Property

#End Region

#Region "Telas de Espera"

    ''' <summary>
    ''' A single overlay is reused for every print. The click handler shows it, and each outcome
    ''' hides it: the catch blocks on failure, Pesquisa_Concluida otherwise.
    ''' </summary>
    Private Tela_Espera As New Espera_Circular

#End Region

#End Region

#Region "Construtor"

    Public Sub New()
        InitializeComponent()
        ' Set after InitializeComponent, so the bindings declared in XAML resolve against the
        ' controller's properties.
        DataContext = Controlador
    End Sub

#End Region

#Region "Eventos do Controlador"

    ''' <summary>
    ''' Both branches hide the overlay over 300 ms and then act inside the callback given to
    ''' Ocultar_Tela. The error dialog or the report therefore opens from that callback, not right
    ''' away. The event is marked handled either way.
    ''' </summary>
    Private Sub _Controlador_Pesquisa_Concluida(ByVal sender As Object, ByVal e As Pesquisa_ConcluidaEventArgs) Handles _Controlador.Pesquisa_Concluida
        e.Handled = True
        If Not e.Exception Is Nothing Then
            ' When the search ends with an exception, no report opens and the error is shown with
            ' focus returning to the print button.
            Ocultar_Tela(Tela_Espera, 300, 0, True, Sub()
                                                        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", e.Exception.Message, , , , , , , btnImprimir)
                                                    End Sub)
        Else
            Ocultar_Tela(Tela_Espera, 300, 0, True, Sub()
                                                        ' The report's return-focus target is set before
                                                        ' Abrir_Relatorio is called, so the report already
                                                        ' has it when it opens.
                                                        Relatorio.Retorno_Foco = btnImprimir
                                                        Controlador.Abrir_Relatorio()
                                                    End Sub)
        End If
    End Sub

#End Region

#Region "Imprimir"

    ''' <summary>
    ''' Takes no parameters, so the Ctrl+P handler can call it directly as well as through the Click
    ''' event.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False)
        ' Focus defaults to the print button. It moves to a field only when the caught exception
        ' names one that a Select Case below recognises. Any other name still shows its message,
        ' but focus returns to the button.
        Dim Campo_Foco As Object = btnImprimir
        Dim Alerta As String = ""
        Try
            Controlador.Pesquisa_Vendas_Cliente()
            ' Runs only if Pesquisa_Vendas_Cliente returned without throwing. The log text adds
            ' the readable name of the current Tipo_Relatorio, read through
            ' Ex_Enumeradores.Ler_Nome.
            Dim Texto_Log As String = "Imprimiu relatório - " & Ex_Enumeradores.Ler_Nome(Controlador.Tipo_Relatorio)
            Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Movimento, S9_Classe_Dados.Util.Log.[Enum].Telas.Rel_Vendas_Por_Cliente, S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Imprimir, Texto_Log)
        Catch Campo_Obrigatorio_Branco As Campo_Obrigatorio_Branco
            ' VB takes the first Catch whose type matches, so these specific validation types must
            ' stay above the final Exception catch. Field names are compared as exact strings. For
            ' example, "Data Inicial" puts the message on Dtp_Inicio and makes it the focus
            ' target.
            Select Case Campo_Obrigatorio_Branco.Nome_Campo
                Case "Data Inicial"
                    Campo_Foco = Dtp_Inicio
                    Dtp_Inicio.Mensagem_Erro = Campo_Obrigatorio_Branco.Message
                Case "Data Final"
                    Campo_Foco = Dtp_Fim
                    Dtp_Fim.Mensagem_Erro = Campo_Obrigatorio_Branco.Message
                Case "Filial"
                    Campo_Foco = Text_Filial
                    Text_Filial.Mensagem_Erro = Campo_Obrigatorio_Branco.Message
            End Select
            Ocultar_Tela(Tela_Espera, 300, 0, True, Sub()
                                                        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Campo_Obrigatorio_Branco.Message, , , , , , , Campo_Foco)
                                                    End Sub)
        Catch Ex As Campo_Incorreto
            ' Only "Filial Acesso" is mapped here, and it marks Text_Filial. Any other
            ' Campo_Incorreto keeps focus on the print button.
            Select Case Ex.Nome_Campo
                Case "Filial Acesso"
                    Campo_Foco = Text_Filial
                    Text_Filial.Mensagem_Erro = Ex.Message
            End Select
            Ocultar_Tela(Tela_Espera, 300, 0, True, Sub()
                                                        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Ex.Message, , , , , , , Campo_Foco)
                                                    End Sub)
        Catch Campo_Corporate As Campo_Corporate
            ' Maps four field names to their controls: "Novo Código" to cbo_Trocar, "Vendedor",
            ' "VendedorII" and "Comissionado" to their text boxes. Each control gets the exception
            ' message as its error text.
            Select Case Campo_Corporate.Nome_Campo
                Case "Novo Código"
                    Campo_Foco = cbo_Trocar
                    cbo_Trocar.Mensagem_Erro = Campo_Corporate.Message
                Case "Vendedor"
                    Campo_Foco = Text_Vendedor
                    Text_Vendedor.Mensagem_Erro = Campo_Corporate.Message
                Case "VendedorII"
                    Campo_Foco = Text_Vendedor2
                    Text_Vendedor2.Mensagem_Erro = Campo_Corporate.Message
                Case "Comissionado"
                    Campo_Foco = Text_Comissionado
                    Text_Comissionado.Mensagem_Erro = Campo_Corporate.Message
            End Select
            Ocultar_Tela(Tela_Espera, 300, 0, True, Sub()
                                                        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Campo_Corporate.Message, , , , , , , Campo_Foco)
                                                    End Sub)
        Catch ex As Exception
            ' Any other failure is shown under the "Erro" title. Campo_Foco is still the print
            ' button here, because no field was matched.
            Ocultar_Tela(Tela_Espera, 300, 0, True, Sub()
                                                        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, , , , , , , Campo_Foco)
                                                    End Sub)
        End Try
    End Sub

#End Region

#Region "Teclas de Atalho"


    ''' <summary>
    ''' Marks every key handled up front, then resets Handled to False for keys it does not act on,
    ''' so those keep routing. Ctrl+P prints only while the button is enabled. P without Ctrl passes
    ''' through. Escape is always consumed and closes the screen through Botoes_Controle_Tela.
    ''' </summary>
    Private Sub Tela_Relatorio_Vendas_Por_Cliente_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True
        ' Masks the Control bit out of the current modifiers, so Ctrl+Shift+P also counts as
        ' Ctrl+P.
        Dim Control As Boolean = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control)
        Select Case e.Key
            Case Key.P
                If Control Then
                    If btnImprimir.IsEnabled Then btnImprimir_Click()
                Else : e.Handled = False
                End If
            Case Key.Escape : Botoes_Controle_Tela.Fechar()
            Case Else : e.Handled = False
        End Select
    End Sub

    Private Sub Tela_Relatorio_Vendas_Por_Cliente_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method keeps its value per instance across calls. Loaded
        ' can fire again, for example when the screen is re-parented, and only the first time
        ' moves focus to Text_Filial.
        Static Carregada As Boolean
        If Carregada Then Exit Sub
        Carregada = True
        Text_Filial.Focus()
    End Sub

#End Region

#Region "Fechar pelo duplo clique no topo"

    ''' <summary>
    ''' While the screen is not docked, the double-click is swallowed before the title-bar buttons
    ''' see it. While docked, it passes through to their normal handling.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        If Not Acoplado Then
            e.Handled = True
        Else : e.Handled = False
        End If
    End Sub

#End Region

#Region "Filial"

    ''' <summary>
    ''' The branch search is delegated to the controller's Detalhe_Filial. The text already typed in
    ''' Text_Filial is passed along with the screen's root and content elements.
    ''' </summary>
    Private Sub Text_Filial_Clicou_Lupa(ByVal sender As Object, ByVal e As Clicou_LupaEventArgs) Handles Text_Filial.Clicou_Lupa
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Text_Cliente, , Text_Filial.Text, , , , , , , , Text_Filial)
    End Sub

#End Region

#Region "Cliente"

    ''' <summary>
    ''' Holds only the latest customer panel. Assigning a new instance to a WithEvents field moves
    ''' the Handles binding for Terminou_Pesquisa to that instance and drops it from the old one.
    ''' </summary>
    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

    Private Sub Text_Cliente_Clicou_Lupa(ByVal sender As Object, ByVal e As Clicou_LupaEventArgs) Handles Text_Cliente.Clicou_Lupa
        ' A fresh panel is built on every click, with three layout templates (simple, medium,
        ' complete). No state from an earlier search carries over.
        Me._Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Clientes - Busca",
                                                                                                                  New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                                                                                                  "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento",
                                                                                                                  "Nome",
                                                                                                                  New CustomerSupplierSearchFilterView(), , , , , , , , , , , , ,
                                                                                                                  New Classe_Cli_For(False, False))
        ' Photos are searched only while the complete template is shown. The lambda reads the
        ' field at run time, so it always acts on whichever panel the field currently holds.
        AddHandler Me._Pesquisa_Cliente.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                              Me._Pesquisa_Cliente.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
                                                          End Sub
        ' Sets the photo flag for the starting layout too. The handler above only runs on later
        ' Alterou_Template events.
        Me._Pesquisa_Cliente.Controlador.Pesquisar_Fotos = Me._Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor"
        ' The filter is cleared first, then limited to active records of the customer type only,
        ' three per page.
        With Me._Pesquisa_Cliente.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Tipo_Cliente = True
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = False
            .Tipo_Funcionario = False
            .Todos_Ativo_Inativo = False
            .Ativo = True
            .Registros_Pagina = 3
        End With
        ' The host window and this screen are captured in locals before the animations start, so
        ' the completion lambdas use the same references.
        Dim Janela As Window = Janela_Responsavel
        Dim Tela_Atual As FrameworkElement = Me
        ' The height animation's completion pins Height to the panel's minimum, because the
        ' animated value alone is not left as the property's set value. The customer panel's
        ' target sizes come from its own Altura_Minima and Largura_Minima, not from fixed numbers.
        Animar_Altura(Tela_Atual, Tela_Atual.ActualHeight, Me._Pesquisa_Cliente.Altura_Minima, Nothing, 100, 0, Sub()
                                                                                                                     Tela_Atual.Height = Me._Pesquisa_Cliente.Altura_Minima
                                                                                                                     ' The window is resized only when it is a
                                                                                                                     ' JaltaRioJanela_Host; any other host window keeps
                                                                                                                     ' its size.
                                                                                                                     If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Width = Me._Pesquisa_Cliente.Largura_Minima
                                                                                                                 End Sub, False)
        ' The panel opens only when the width animation completes. It starts at opacity 0 and
        ' Exibir(100) fades it in, so it never appears at the old size. Text_Classe_Cliente is
        ' passed as the first control argument and Text_Cliente as the later one.
        Animar_Largura(Tela_Atual, Tela_Atual.ActualWidth, Me._Pesquisa_Cliente.Largura_Minima, Nothing, 100, 0,
                       Sub()
                           Me._Pesquisa_Cliente.Opacity = 0
                           Me._Pesquisa_Cliente.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Text_Classe_Cliente, Text_Cliente.Text, New System.Windows.Thickness(10, 50, 10, 50), Text_Cliente, False, Botoes_Controle_Tela.Mostrar_Chanfro)
                           Me._Pesquisa_Cliente.Exibir(100)
                           Tela_Atual.Width = Me._Pesquisa_Cliente.Largura_Minima
                           If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Height = Me._Pesquisa_Cliente.Altura_Minima
                       End Sub, False)
    End Sub

#End Region

#Region "Classe Cliente"

    Private Sub Text_Classe_Cliente_Clicou_Lupa(ByVal sender As Object, ByVal e As Clicou_LupaEventArgs) Handles Text_Classe_Cliente.Clicou_Lupa
        Controlador.Detalhe_Classe_Cliente.Selecionar(Tela_Raiz, Tela_Em_Si, "Classes de Clientes - Busca", Dtp_Inicio, , Text_Classe_Cliente.Text, , , , , , , , Text_Classe_Cliente)
    End Sub

#End Region

#Region "Vendedor"

    Private WithEvents _Pesquisa_Vendedores As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

    Private Sub Text_Vendedor_Clicou_Lupa(ByVal sender As Object, ByVal e As Clicou_LupaEventArgs) Handles Text_Vendedor.Clicou_Lupa
        ' The seller panel uses the same three-template setup with employee types. Unlike the
        ' customer panel, it calls no Limpar_Propriedades and sets no initial photo flag from
        ' Layout_Inicial.
        Me._Pesquisa_Vendedores = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários  - Busca",
                                                                                                                          New String() {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"},
                                                                                                                          "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento",
                                                                                                                          "Nome",
                                                                                                                          New Tela_Funcionarios_Busca_Filtro, , , , , , , , , , , , ,
                                                                                                                          New Classe_Funcionarios(False, False))

        ' Photos are searched only for the complete employee template.
        AddHandler Me._Pesquisa_Vendedores.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                                 Me._Pesquisa_Vendedores.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"
                                                             End Sub
        With Me._Pesquisa_Vendedores.Controlador.Controlador_Filtro
            .Tecnico = False
            .Vendedor_Tecnico = False
            .Vendedor = False
            .Todos_Vendedor_Tecnico = True
            .Registros_Pagina = 3
        End With
        With Me._Pesquisa_Vendedores
            ' Fixed minimum size, 432 high by 908 wide. The opening animations use these as their
            ' targets and the completions pin the screen and host window to them.
            .MinHeight = 432
            .MinWidth = 908
        End With
        Dim Janela As Window = Janela_Responsavel
        Dim Tela_Atual As FrameworkElement = Me
        ' The same two-stage animation as the customer lookup, timed by Tempo. The panel opens
        ' from the width completion, and the host window is resized only when it is a
        ' JaltaRioJanela_Host.
        Animar_Altura(Tela_Atual, Tela_Atual.ActualHeight, Me._Pesquisa_Vendedores.MinHeight, Nothing, Tempo, 0, Sub()
                                                                                                                      Tela_Atual.Height = Me._Pesquisa_Vendedores.MinHeight
                                                                                                                      If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Width = Me._Pesquisa_Vendedores.MinWidth
                                                                                                                  End Sub, False)
        Animar_Largura(Tela_Atual, Tela_Atual.ActualWidth, Me._Pesquisa_Vendedores.MinWidth, Nothing, Tempo, 0, Sub()
                                                                                                                     Me._Pesquisa_Vendedores.Opacity = 0
                                                                                                                     Me._Pesquisa_Vendedores.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Text_Vendedor2, Text_Vendedor.Text, New System.Windows.Thickness(10, 50, 10, 50), Text_Vendedor, False, True)
                                                                                                                     Me._Pesquisa_Vendedores.Exibir(Tempo)
                                                                                                                     Tela_Atual.Width = Me._Pesquisa_Vendedores.MinWidth
                                                                                                                     If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Height = Me._Pesquisa_Vendedores.MinHeight
                                                                                                                 End Sub, False)
    End Sub

#End Region

#Region "Vendedor 2"

    Private WithEvents _Pesquisa_Vendedores2 As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

    Private Sub Text_Vendedor2_Clicou_Lupa(ByVal sender As Object, ByVal e As Clicou_LupaEventArgs) Handles Text_Vendedor2.Clicou_Lupa
        ' Mirrors the first seller lookup. Its own field and Terminou_Pesquisa handler route the
        ' result to Detalhe_Vendedor2 instead of Detalhe_Vendedor.
        Me._Pesquisa_Vendedores2 = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários  - Busca",
                                                                                                                          New String() {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"},
                                                                                                                          "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento",
                                                                                                                          "Nome",
                                                                                                                          New Tela_Funcionarios_Busca_Filtro, , , , , , , , , , , , ,
                                                                                                                          New Classe_Funcionarios(False, False))

        AddHandler Me._Pesquisa_Vendedores2.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                                  Me._Pesquisa_Vendedores2.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"
                                                              End Sub
        ' Same filter as the first seller lookup: all sellers and technicians, three per page.
        With Me._Pesquisa_Vendedores2.Controlador.Controlador_Filtro
            .Tecnico = False
            .Vendedor_Tecnico = False
            .Vendedor = False
            .Todos_Vendedor_Tecnico = True
            .Registros_Pagina = 3
        End With
        With Me._Pesquisa_Vendedores2
            .MinHeight = 432
            .MinWidth = 908
        End With
        Dim Janela As Window = Janela_Responsavel
        Dim Tela_Atual As FrameworkElement = Me
        ' Animation targets are the fixed 432 by 908 set just above.
        Animar_Altura(Tela_Atual, Tela_Atual.ActualHeight, Me._Pesquisa_Vendedores2.MinHeight, Nothing, Tempo, 0, Sub()
                                                                                                                       Tela_Atual.Height = Me._Pesquisa_Vendedores2.MinHeight
                                                                                                                       If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Width = Me._Pesquisa_Vendedores2.MinWidth
                                                                                                                   End Sub, False)
        Animar_Largura(Tela_Atual, Tela_Atual.ActualWidth, Me._Pesquisa_Vendedores2.MinWidth, Nothing, Tempo, 0, Sub()
                                                                                                                      Me._Pesquisa_Vendedores2.Opacity = 0
                                                                                                                      ' Text_Comissionado is passed as the first control
                                                                                                                      ' argument, and the Text_Vendedor2 text is the value
                                                                                                                      ' handed to the search.
                                                                                                                      Me._Pesquisa_Vendedores2.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Text_Comissionado, Text_Vendedor2.Text, New System.Windows.Thickness(10, 50, 10, 50), Text_Vendedor2, False, True)
                                                                                                                      Me._Pesquisa_Vendedores2.Exibir(Tempo)
                                                                                                                      Tela_Atual.Width = Me._Pesquisa_Vendedores2.MinWidth
                                                                                                                      If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Height = Me._Pesquisa_Vendedores2.MinHeight
                                                                                                                  End Sub, False)
    End Sub

#End Region

#Region "Comissionado"

    Private WithEvents _Pesquisa_Comissionado As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

    Private Sub Text_Comissionado_Clicou_Lupa(ByVal sender As Object, ByVal e As Clicou_LupaEventArgs) Handles Text_Comissionado.Clicou_Lupa
        ' The title comes from Ambiente.Sistema.Texto_Editavel_Comissionado plus " - Busca", so it
        ' follows whatever label the system configuration holds.
        Me._Pesquisa_Comissionado = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)(Ambiente.Sistema.Texto_Editavel_Comissionado & " - Busca",
                                                                                                                          New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                                                                                                          "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento",
                                                                                                                          "Nome",
                                                                                                                          New CustomerSupplierSearchFilterView(), , , , , , , , , , , , ,
                                                                                                                          New Classe_Cli_For(False, False))
        AddHandler Me._Pesquisa_Comissionado.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                                   Me._Pesquisa_Comissionado.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
                                                               End Sub
        ' Cleared first, then limited to active records of the commissioned type only, three per
        ' page.
        With Me._Pesquisa_Comissionado.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Tipo_Cliente = False
            .Tipo_Comissionado = True
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = False
            .Tipo_Funcionario = False
            .Todos_Ativo_Inativo = False
            .Ativo = True
            .Registros_Pagina = 3
        End With
        With Me._Pesquisa_Comissionado
            .MinHeight = 432
            .MinWidth = 908
        End With
        Dim Janela As Window = Janela_Responsavel
        Dim Tela_Atual As FrameworkElement = Me
        Animar_Altura(Tela_Atual, Tela_Atual.ActualHeight, Me._Pesquisa_Comissionado.MinHeight, Nothing, Tempo, 0, Sub()
                                                                                                                        Tela_Atual.Height = Me._Pesquisa_Comissionado.MinHeight
                                                                                                                        If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Width = Me._Pesquisa_Comissionado.MinWidth
                                                                                                                    End Sub, False)
        Animar_Largura(Tela_Atual, Tela_Atual.ActualWidth, Me._Pesquisa_Comissionado.MinWidth, Nothing, Tempo, 0, Sub()
                                                                                                                       Me._Pesquisa_Comissionado.Opacity = 0
                                                                                                                       ' Check_Trocar is passed as the first control
                                                                                                                       ' argument, and the typed Text_Comissionado text
                                                                                                                       ' seeds the search.
                                                                                                                       Me._Pesquisa_Comissionado.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Check_Trocar, Text_Comissionado.Text, New System.Windows.Thickness(10, 50, 10, 50), Text_Comissionado, False, True)
                                                                                                                       Me._Pesquisa_Comissionado.Exibir(Tempo)
                                                                                                                       Tela_Atual.Width = Me._Pesquisa_Comissionado.MinWidth
                                                                                                                       If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Height = Me._Pesquisa_Comissionado.MinHeight
                                                                                                                   End Sub, False)
    End Sub

#End Region

#Region "Eventos da Pagina de Pesquisa"
    ''' <summary>
    ''' The restore animations run whether the search was cancelled or not, shrinking the screen
    ''' back to Tela_Raiz's minimum size. A null selection or a cancel then leaves the customer
    ''' detail unchanged.
    ''' </summary>
    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Cliente.Terminou_Pesquisa
        Dim Tela_Atual As FrameworkElement = Me
        Animar_Altura(Tela_Atual, Tela_Atual.ActualHeight, Tela_Raiz.MinHeight, Nothing, 100, 0,
                      Sub()
                          Tela_Atual.Height = Tela_Raiz.MinHeight
                      End Sub, True)
        Animar_Largura(Tela_Atual, Tela_Atual.ActualWidth, Tela_Raiz.MinWidth, Nothing, 100, 0,
                       Sub()
                           Tela_Atual.Width = Tela_Raiz.MinWidth
                       End Sub, True)
        If Entidade_Selecionada Is Nothing Then Exit Sub
        If Cancelado Then Exit Sub

        ' DirectCast succeeds only if the selected object is a Cli_For at run time. The code, name
        ' and order are read from it in that order, with no Desabilita_Buscas guard around them.
        Controlador.Detalhe_Cliente.Valor_Chave = DirectCast(Entidade_Selecionada, Cli_For).Codigo
        Controlador.Detalhe_Cliente.Valor_Detalhe = DirectCast(Entidade_Selecionada, Cli_For).Nome
        Controlador.Detalhe_Cliente.Valor_Salvar = DirectCast(Entidade_Selecionada, Cli_For).Ordem

    End Sub

    Private Sub _Pesquisa_Vendedores_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Vendedores.Terminou_Pesquisa
        Dim Tela_Atual As FrameworkElement = Me
        ' Restores the size with Tempo as the duration. Nothing is copied when the search was
        ' cancelled or returned no record.
        Animar_Altura(Tela_Atual, Tela_Atual.ActualHeight, Tela_Raiz.MinHeight, Nothing, Tempo, 0,
                      Sub()
                          Tela_Atual.Height = Tela_Raiz.MinHeight
                      End Sub, True)
        Animar_Largura(Tela_Atual, Tela_Atual.ActualWidth, Tela_Raiz.MinWidth, Nothing, Tempo, 0,
                       Sub()
                           Tela_Atual.Width = Tela_Raiz.MinWidth
                       End Sub, True)
        If Not Cancelado Then
            If Entidade_Selecionada Is Nothing Then Exit Sub

            ' Desabilita_Buscas is set to True before the three values are copied and back to
            ' False afterwards. Sellers show Apelido as the detail text, where customers and
            ' commissioned records show Nome.
            Controlador.Detalhe_Vendedor.Desabilita_Buscas = True
            Controlador.Detalhe_Vendedor.Valor_Salvar = Entidade_Selecionada.Ordem
            Controlador.Detalhe_Vendedor.Valor_Chave = Entidade_Selecionada.Codigo
            Controlador.Detalhe_Vendedor.Valor_Detalhe = Entidade_Selecionada.Apelido
            Controlador.Detalhe_Vendedor.Desabilita_Buscas = False
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the first seller handler, but it writes into Detalhe_Vendedor2.
    ''' </summary>
    Private Sub _Pesquisa_Vendedores2_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Vendedores2.Terminou_Pesquisa
        Dim Tela_Atual As FrameworkElement = Me
        Animar_Altura(Tela_Atual, Tela_Atual.ActualHeight, Tela_Raiz.MinHeight, Nothing, Tempo, 0,
                      Sub()
                          Tela_Atual.Height = Tela_Raiz.MinHeight
                      End Sub, True)
        Animar_Largura(Tela_Atual, Tela_Atual.ActualWidth, Tela_Raiz.MinWidth, Nothing, Tempo, 0,
                       Sub()
                           Tela_Atual.Width = Tela_Raiz.MinWidth
                       End Sub, True)
        If Not Cancelado Then
            If Entidade_Selecionada Is Nothing Then Exit Sub

            ' The same Desabilita_Buscas bracket and Ordem, Codigo, Apelido copy, applied to the
            ' second seller.
            Controlador.Detalhe_Vendedor2.Desabilita_Buscas = True
            Controlador.Detalhe_Vendedor2.Valor_Salvar = Entidade_Selecionada.Ordem
            Controlador.Detalhe_Vendedor2.Valor_Chave = Entidade_Selecionada.Codigo
            Controlador.Detalhe_Vendedor2.Valor_Detalhe = Entidade_Selecionada.Apelido
            Controlador.Detalhe_Vendedor2.Desabilita_Buscas = False
        End If
    End Sub

    ''' <summary>
    ''' The panel was built for Cli_For_Movimento, but this handler takes Cli_For directly, so no
    ''' cast is needed before copying Ordem, Codigo and Nome.
    ''' </summary>
    Private Sub _Pesquisa_Comissionado_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Cli_For) Handles _Pesquisa_Comissionado.Terminou_Pesquisa
        Dim Tela_Atual As FrameworkElement = Me
        Animar_Altura(Tela_Atual, Tela_Atual.ActualHeight, Tela_Raiz.MinHeight, Nothing, Tempo, 0,
                      Sub()
                          Tela_Atual.Height = Tela_Raiz.MinHeight
                      End Sub, True)
        Animar_Largura(Tela_Atual, Tela_Atual.ActualWidth, Tela_Raiz.MinWidth, Nothing, Tempo, 0,
                       Sub()
                           Tela_Atual.Width = Tela_Raiz.MinWidth
                       End Sub, True)
        If Not Cancelado Then
            If Entidade_Selecionada Is Nothing Then Exit Sub

            ' The bracket and copy order match the seller handlers, with Nome as the detail text.
            Controlador.Detalhe_Comissionado.Desabilita_Buscas = True
            Controlador.Detalhe_Comissionado.Valor_Salvar = Entidade_Selecionada.Ordem
            Controlador.Detalhe_Comissionado.Valor_Chave = Entidade_Selecionada.Codigo
            Controlador.Detalhe_Comissionado.Valor_Detalhe = Entidade_Selecionada.Nome
            Controlador.Detalhe_Comissionado.Desabilita_Buscas = False
        End If
    End Sub
#End Region

#Region "Ajuda Filial"

    ''' <summary>
    ''' The Static local keeps the last help popup for this instance. A new one is created only when
    ''' none exists or the previous one reports Fechado, so clicking while it is open does nothing.
    ''' </summary>
    Private Sub B_Ajuda_Filial_Click(sender As Object, e As RoutedEventArgs) Handles B_Ajuda_Filial.Click
        Static Ajuda_Filial As Ajuda_Rel_Vendas_Por_Cliente_Filial
        If Ajuda_Filial Is Nothing OrElse Ajuda_Filial.Situacao = JaltaRioPopup_Situacao.Fechado Then
            Ajuda_Filial = New Ajuda_Rel_Vendas_Por_Cliente_Filial
            Ajuda_Filial.Mostrar(Me, B_Ajuda_Filial)
        End If
    End Sub

#End Region

#Region "Outros Eventos"

    ''' <summary>
    ''' Changing the end date clears both the error and the warning on the start date, but only when
    ''' the start date currently shows an error. For example, a "Data Inicial" message left by a
    ''' failed print disappears once the end date changes.
    ''' </summary>
    Private Sub Dtp_Fim_Data_Selecionada_Changed(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Dtp_Fim.Data_Selecionada_Changed
        If Not String.IsNullOrEmpty(Dtp_Inicio.Mensagem_Erro) Then
            Dtp_Inicio.Mensagem_Erro = ""
            Dtp_Inicio.Mensagem_Atencao = ""
        End If
    End Sub

#End Region

End Class
