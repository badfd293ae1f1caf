' Runs a screen for a report of sales with discount. The user picks a branch and a salesperson
' through lookup panels and then prints. Controlador is both the binding source and the object
' that builds the report, and lookup results are written into its Detalhe_Vendedor and
' Detalhe_Filial. Opening a lookup animates this screen, and the host window when it is a
' JaltaRioJanela_Host, up to a size that fits the panel. Closing the lookup shrinks it back to the
' minimum size of Tela_Raiz. Printing always goes through Pesquisar, which is reached from the
' print button or Ctrl+P and turns the date validation exceptions into a dialog with the offending
' date box marked.
Imports System.ComponentModel
Imports System.Windows
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports JaltaRiocontrols
Imports System.Windows.Input

Partial Public Class Tela_Rel_Vendas_Com_Desconto : Inherits JaltaRioTela_Acoplavel

    ''' <summary>
    ''' The DataContext is set after InitializeComponent, so bindings declared in the markup resolve
    ''' against Controlador. VB runs field initializers before the rest of this body, so Controlador
    ''' already holds an instance here.
    ''' </summary>
    Public Sub New()
        ' Chamada necessária pelo designer.
        InitializeComponent()
        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        Me.DataContext = Controlador

    End Sub
    ''' <summary>
    ''' This single report controller lives as long as the screen. It is shared by the bindings, by
    ''' both lookup flows (which store their choices in it) and by Pesquisar (which prints from it).
    ''' </summary>
    Dim WithEvents Controlador As New Classe_Vendas_Desconto_Relatorio

    Private Shadows WithEvents _Busca_Basico_Filiais As Tela_Busca_Basicos(Of S9_Classe_Dados.Filiais, S9_Classe_Dados.Filiais)
    Private WithEvents _Pesquisa_Vendedor As Tela_Busca_Simples(Of S9DbContext, S9_Classe_Dados.Funcionarios, S9_Classe_Dados.Funcionarios, S9_Classes.Classe_Funcionarios, Tela_Funcionarios)

    ''' <summary>
    ''' This is the duration passed to the resize animations and the fade-in when the branch lookup
    ''' closes; the other resize calls in this class pass 100 directly.
    ''' </summary>
    Private Tempo As Decimal = 1000

    ''' <summary>
    ''' The Control state is read from the keyboard device rather than from the event. Ctrl+P
    ''' therefore prints only while B_Imprimir is enabled, so the shortcut follows the button's
    ''' state. Escape closes the screen only while the control buttons are enabled.
    ''' </summary>
    Private Sub Tela_Rel_Vendas_Com_Desconto_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        Dim Ctrl As Boolean
        Ctrl = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control)
        Select Case e.Key
            Case Key.P
                If Ctrl Then
                    If B_Imprimir.IsEnabled Then Pesquisar()
                Else
                    e.Handled = False
                End If
            Case Key.Escape : If Botoes_Controle_Tela.IsEnabled Then Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select
    End Sub
    Private Shadows Sub Tela_Rel_Vendas_Com_Desconto_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' VB keeps a Static local in an instance method per instance. The focus move therefore
        ' happens on the first Loaded of this screen only, even if Loaded fires again when the
        ' screen is re-attached.
        Static Carregou As Boolean = False
        If Carregou Then Exit Sub ' Evita que mais de um controle faça isso ao mesmo tempo. Isso pode ocorrer se o load da janela estiver ocorrendo ao mesmo tempo em que o load do controle
        Carregou = True
        Busca_Filial.Focus()
    End Sub


    ''' <summary>
    ''' A new employee lookup is built on each click, so handlers and state from an earlier lookup
    ''' are not reused.
    ''' </summary>
    Private Sub Busca_Vendedor_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Vendedor.Clicou_Lupa
        With Me
            ._Pesquisa_Vendedor = New Tela_Busca_Simples(Of S9DbContext, S9_Classe_Dados.Funcionarios, S9_Classe_Dados.Funcionarios, S9_Classes.Classe_Funcionarios, S9_Telas.Tela_Funcionarios)("Funcionários - Busca", {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"},
                                                                                                                                                                                      "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome",
                                                                                                                                                                                      New Tela_Funcionarios_Busca_Filtro, Nothing,
                                                                                                                                                                                      Nothing, False, False,
                                                                                                                                                                                      Nothing, "", "Últimos Acessados",
                                                                                                                                                                                      Nothing, True, Nothing, False, ,
                                                                                                                                                                                      New S9_Classes.Classe_Funcionarios(False, False))
            AddHandler _Pesquisa_Vendedor.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                                 ' Photos are searched only while the full template
                                                                 ' is showing; switching to the simple or medium
                                                                 ' template turns them off again.
                                                                 _Pesquisa_Vendedor.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")
                                                             End Sub
            Dim OwnerWindow = Janela_Responsavel
            ' The target size is the fixed lookup area plus the panel's own padding. For example,
            ' with a padding of 10 on every side the screen grows to 928 by 552.
            Dim TargetHeight As Decimal = 532 + (_Pesquisa_Vendedor.Padding.Top + _Pesquisa_Vendedor.Padding.Bottom)
            Dim TargetWidth As Decimal = 908 + (_Pesquisa_Vendedor.Padding.Right + _Pesquisa_Vendedor.Padding.Left)
            ' The two animations run side by side. The height callback sets the owner window's
            ' width and the width callback sets its height, so the host window is resized only
            ' once each animation finishes.
            Animar_Altura(Me, CInt(Me.ActualHeight), Convert.ToInt32(TargetHeight), , 100, , Sub()
                                                                                          Me.Height = CDbl(TargetHeight)
                                                                                          If TypeOf OwnerWindow Is JaltaRioJanela_Host Then OwnerWindow.Width = CDbl(TargetWidth)
                                                                                      End Sub)

            Animar_Largura(Me, CInt(Me.ActualWidth), Convert.ToInt32(TargetWidth), , 100, , Sub()
                                                                                         Me.Width = CDbl(TargetWidth)
                                                                                         If TypeOf OwnerWindow Is JaltaRioJanela_Host Then OwnerWindow.Height = CDbl(TargetHeight)
                                                                                         ' The lookup is opened only from the width
                                                                                         ' animation's completion. The panel therefore
                                                                                         ' appears after the screen has widened, and it is
                                                                                         ' pre-filled with whatever text was typed into
                                                                                         ' Busca_Vendedor.
                                                                                         _Pesquisa_Vendedor.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, DatePicker_Data_Inicial, Busca_Vendedor.Text, New Thickness(30, 25, 30, 25), Busca_Vendedor, False, True, True, True, True)
                                                                                     End Sub)
            Busca_Vendedor.Reseta_7_Segundos()
        End With
    End Sub


    Private Sub _Pesquisa_Vendedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Vendedor.Terminou_Pesquisa
        ' The screen shrinks back to the minimums of Tela_Raiz whether the lookup was confirmed or
        ' cancelled. Only a real selection goes on to change the controller.
        Animar_Altura(Me, CInt(Me.ActualHeight), CInt(Tela_Raiz.MinHeight), , 100, , Sub() Me.Height = Tela_Raiz.MinHeight, True)
        Animar_Largura(Me, CInt(Me.ActualWidth), CInt(Tela_Raiz.MinWidth), , 100, , Sub() Me.Width = Tela_Raiz.MinWidth, True)
        If Cancelado Or Entidade_Selecionada Is Nothing Then Exit Sub
        With Controlador.Detalhe_Vendedor
            ' The three values are written while Desabilita_Buscas is set, so they are assigned
            ' together as one selection before it is cleared. Ordem is the value saved, Codigo is
            ' the key and Apelido is the text shown.
            .Desabilita_Buscas = True
            .Valor_Salvar = Entidade_Selecionada.Ordem
            .Valor_Chave = Entidade_Selecionada.Codigo
            .Valor_Detalhe = Entidade_Selecionada.Apelido
            .Desabilita_Buscas = False
        End With

    End Sub

    Private Sub Busca_Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Filial.Clicou_Lupa
        Dim _Tela_Escolhida As Tela_Busca_Basicos(Of Filiais, Filiais)
        ' Selecionar places the branch lookup inside Tela_Raiz, and the next line finds it there.
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", DatePicker_Data_Inicial, , Busca_Filial.Text, , , , , , , , Busca_Filial)
        ' The panel is matched by its exact type (a subclass would not match), and the first match
        ' wins. When none is found, the screen keeps its size.
        _Tela_Escolhida = (From telas As UIElement In Tela_Raiz.Children Where telas.GetType Is GetType(Tela_Busca_Basicos(Of Filiais, Filiais)) Select telas).FirstOrDefault
        If _Tela_Escolhida IsNot Nothing Then
            Dim OwnerWindow = Janela_Responsavel
            Dim BranchElement As FrameworkElement = Me
            ' The branch lookup needs a smaller area than the salesperson lookup: 508 by 392 plus
            ' padding. For example, with a padding of 5 on each side this gives 518 by 402.
            Dim BranchHeight As Decimal = 392 + (_Tela_Escolhida.Padding.Top + _Tela_Escolhida.Padding.Bottom)
            Dim BranchWidth As Decimal = 508 + (_Tela_Escolhida.Padding.Right + _Tela_Escolhida.Padding.Left)
            ' The handlers are attached to the panel just found. The screen grows when that panel
            ' loads and returns to the Tela_Raiz minimums when it unloads, so closing the lookup
            ' restores the size without a separate close handler.
            AddHandler _Tela_Escolhida.Unloaded, Sub()
                                                     Animar_Altura(BranchElement, CInt(BranchElement.ActualHeight), CInt(Tela_Raiz.MinHeight), , 100, , Sub() BranchElement.Height = Tela_Raiz.MinHeight, True)
                                                     Animar_Largura(BranchElement, CInt(BranchElement.ActualWidth), CInt(Tela_Raiz.MinWidth), , 100, , Sub() BranchElement.Width = Tela_Raiz.MinWidth, True)
                                                 End Sub
            AddHandler _Tela_Escolhida.Loaded, Sub()
                                                   Animar_Altura(BranchElement, CInt(BranchElement.ActualHeight), Convert.ToInt32(BranchHeight), , 100, , Sub()
                                                                                                                                                         BranchElement.Height = CDbl(BranchHeight)
                                                                                                                                                         If TypeOf OwnerWindow Is JaltaRioJanela_Host Then OwnerWindow.Width = CDbl(BranchWidth)
                                                                                                                                                     End Sub, False)
                                                   Animar_Largura(BranchElement, CInt(BranchElement.ActualWidth), Convert.ToInt32(BranchWidth), , 100, , Sub()
                                                                                                                                                        BranchElement.Width = CDbl(BranchWidth)
                                                                                                                                                        If TypeOf OwnerWindow Is JaltaRioJanela_Host Then OwnerWindow.Height = CDbl(BranchHeight)
                                                                                                                                                    End Sub, False)
                                               End Sub
        End If
    End Sub

    Private Sub _Busca_Basico_Filiais_Fechou_Janela() Handles _Busca_Basico_Filiais.Fechou_Janela
        ' These minimums on the lookup are also the sizes this screen animates to, over Tempo
        ' instead of 100.
        _Busca_Basico_Filiais.MinHeight = 310
        _Busca_Basico_Filiais.MinWidth = 480
        Dim HostWindow = Janela_Responsavel
        Dim TargetElement As FrameworkElement = Me
        Animar_Altura(TargetElement, CInt(TargetElement.ActualHeight), CInt(_Busca_Basico_Filiais.MinHeight), , Tempo, , Sub()
                                                                                                                        TargetElement.Height = _Busca_Basico_Filiais.MinHeight
                                                                                                                        If TypeOf HostWindow Is JaltaRioJanela_Host Then HostWindow.Width = _Busca_Basico_Filiais.MinWidth
                                                                                                                    End Sub)
        Animar_Largura(TargetElement, CInt(TargetElement.ActualWidth), CInt(_Busca_Basico_Filiais.MinWidth), , Tempo, , Sub()
                                                                                                                       ' Once the width animation ends, the lookup is made
                                                                                                                       ' fully transparent and then faded in. The panel
                                                                                                                       ' thus appears only after the screen has reached its
                                                                                                                       ' new size.
                                                                                                                       _Busca_Basico_Filiais.Opacity = 0
                                                                                                                       JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Busca_Basico_Filiais, Tempo, , , True)
                                                                                                                       TargetElement.Width = _Busca_Basico_Filiais.MinWidth
                                                                                                                       If TypeOf HostWindow Is JaltaRioJanela_Host Then HostWindow.Height = _Busca_Basico_Filiais.MinHeight
                                                                                                                   End Sub)
    End Sub


#Region " Relatório "

    Private Sub B_Imprimir_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Imprimir.Click
        Pesquisar()
    End Sub
    Private Async Sub Pesquisar()
        Try
            With Me
                ' The salesperson selection decides the report. Index 0 asks for an output type
                ' first. Indices 1 to 3 call the salesperson report directly, with no output
                ' choice. Any other index, such as -1 when nothing is selected, prints nothing.
                Select Case Combo_Selecao_Vendedor.SelectedIndex()
                    Case 0
                        Dim Tipo_Impressao As Relatorios.Enum_Tipo_Impressao
                        Tipo_Impressao = Relatorios.Enum_Tipo_Impressao.Nao_Informado
                        Dim _Tela_Escolhida_Impressao As Tela_Selecao_Impressao
                        With Me
                            ' The chooser starts with no type chosen and offers six outputs:
                            ' printed, Excel, Word Matricial, Word X, screen and PDF.
                            _Tela_Escolhida_Impressao = New Tela_Selecao_Impressao(Enumerados.Enum_Tela_Selecao_Impressao.Impressao_Escolhida, Classes.Enum_Tipo_Impressao.Nao_Informado, {Classes.Enum_Tipo_Impressao.Impresso, Classes.Enum_Tipo_Impressao.Excel,
                                                                                    Classes.Enum_Tipo_Impressao.Word_Matricial, Classes.Enum_Tipo_Impressao.Word_X,
                                                                                    Classes.Enum_Tipo_Impressao.Tela,
                                                                                    Classes.Enum_Tipo_Impressao.PDF})
                        End With
                        ' Selecionar shows the chooser over Tela_Raiz and returns the chosen type.
                        ' It returns Nao_Informado when the user leaves without choosing, which
                        ' the next lines treat as a cancelled print.
                        Tipo_Impressao = _Tela_Escolhida_Impressao.Selecionar(Tela_Raiz, Tela_Em_Si)
                        _Tela_Escolhida_Impressao = Nothing
                        If Tipo_Impressao = Relatorios.Enum_Tipo_Impressao.Nao_Informado Then Exit Sub 'Teve que trocar Return por Exit Sub porque não tem como atribuir valor no return dentro de um async eu creio
                        Controlador.Imprimir_Relatorio(Tipo_Impressao)
                    Case 1
                        Controlador.Imprimir_Relatorio_Vendedor()
                    Case 2
                        Controlador.Imprimir_Relatorio_Vendedor()
                    Case 3
                        Controlador.Imprimir_Relatorio_Vendedor()
                End Select

            End With
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' A blank period is refused by the report: the message is shown and the date box left blank marked.
            Dim Data_Recusada = If(ex.Nome_Campo = "Data Inicial", DatePicker_Data_Inicial, DatePicker_Data_Final)
            ' Any Nome_Campo other than "Data Inicial" lands on the final-date picker. Setting
            ' Mensagem_Erro before the dialog means the box is already marked while the message is
            ' shown, and the picker is passed to the dialog as its last argument.
            Data_Recusada.Mensagem_Erro = ex.Message
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , , , , , Data_Recusada)
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            ' A period ending before it starts: the final date is marked.
            DatePicker_Data_Final.Mensagem_Erro = ex.Message
            ' The same pattern applies here: the final date carries the error text, and the dialog
            ' is shown over Tela_Raiz with DatePicker_Data_Final passed as its last argument.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , , , , , DatePicker_Data_Final)
        End Try
    End Sub

#End Region



End Class
