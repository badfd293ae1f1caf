' Dockable screen that gathers branch, date range, table and cost options for the income statement
' report and passes them to a controller that is also its DataContext. Printing validates first,
' writes a log entry, then shows a circular wait overlay whose callback starts the controller's
' search. When the controller raises Terminou_Pesquisas, the report opens, the overlay hides and
' the print button is enabled again. Validation exceptions are matched by field name to the
' control to flag and point the warning dialog at.
Imports S9_Classes
Imports JaltaRioControls
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classe_Dados.Util.Log
Imports S9_Classe_Dados.Util.Log.[Enum]
Imports S9_Funcoes
Imports System.Windows.Input
Imports S9_Classe_Dados

Public Class Tela_Rel_Demonstrativo_Resultado
    Inherits JaltaRioTela_Acoplavel
    ''' <summary>
    ''' WithEvents lets Controlador_Pesquisa_Concluida handle Terminou_Pesquisas, and the same
    ''' instance backs the screen's bindings, so the search reads what the user typed.
    ''' </summary>
    Public WithEvents Controlador As Classe_Demonstrativo_Resultado_Relatorio = New Classe_Demonstrativo_Resultado_Relatorio
    ''' <summary>
    ''' The one overlay instance is shown in btnImprimir_Click and hidden in
    ''' Controlador_Pesquisa_Concluida.
    ''' </summary>
    Dim Tela_Espera As Espera_Circular = New Espera_Circular


    Private Sub Tela_Rel_Demonstrativo_Resultado_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' Every key starts as handled, and branches that do nothing set it back to False so the
        ' key keeps routing. Ctrl+P prints only while the button is enabled, so it cannot start a
        ' second search while one is running.
        e.Handled = True
        ' The bitwise And also counts Control when other modifiers are held, so Ctrl+Shift+P still
        ' prints.
        Dim IsCtrl As Boolean = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control)
        Select Case e.Key

            Case Key.P
                If IsCtrl Then
                    If btnImprimir.IsEnabled Then
                        btnImprimir_Click()
                    End If
                Else
                    e.Handled = False
                End If
            Case Key.Escape
                Me.Botoes_Controle_Tela.Fechar()

            Case Else
                e.Handled = False
        End Select

    End Sub

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.DataContext = Controlador
        ' The controller loads its tables here, before the screen is first shown.
        Controlador.Adiciona_Tabelas()

    End Sub
    Private Sub Tela_Rel_Demonstrativo_Resultado_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        ' WPF can raise Loaded more than once, for example when an element re-enters the tree. The
        ' Static flag limits the initial focus on Filial_Busca to the first time.
        Static jaFoiCarregado As Boolean = False
        If jaFoiCarregado Then Return
        jaFoiCarregado = True
        Me.Filial_Busca.Focus()
    End Sub
    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' Double-clicks on the control buttons are swallowed while the screen is undocked and let
        ' through while it is docked.
        If Not Me.Acoplado Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub
    Private Sub Filial_Busca_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Filial_Busca.Clicou_Lupa
        ' Opens the branch search with the current text as its starting filter and Filial_Busca as
        ' the target field.
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Filial_Busca, , Filial_Busca.Text)
    End Sub

    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        ' Disabled up front. Every catch re-enables it, and on success it stays off until
        ' Controlador_Pesquisa_Concluida runs.
        Me.btnImprimir.IsEnabled = False
        Dim Tela As Object = Nothing
        Dim msg As String = ""
        Dim Log_Descricao As String
        Try


            Controlador.Validar()
            Log_Descricao = "Imprimiu relatório"
            Log.Escrever(Modulo.Relatorio, Telas.Rel_DemonstrativoResultado, Acao_INTERMEDIARIO.Imprimir, Log_Descricao)
            ' The search runs in the overlay's animation callback, so it begins only after the
            ' overlay is displayed.
            Modulo_Animacoes.Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, , , , , New Animacoes.Opacidade_CallBack(Sub() Controlador.Pesquisar_Resultados()))
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Each known field name flags its control with the message and passes it to the dialog
            ' as its last argument. For an unknown name, Tela stays Nothing.
            Select Case ex.Nome_Campo
                Case "Filial"
                    Tela = Filial_Busca
                    Filial_Busca.Mensagem_Erro = ex.Message
                Case "Data Inicial"
                    Tela = Data_De
                    Data_De.Mensagem_Erro = ex.Message
                Case "Data Final"
                    Tela = Data_Ate
                    Data_Ate.Mensagem_Erro = ex.Message
                Case "Tabela"
                    Tela = cbo_Tabela
                    cbo_Tabela.Mensagem_Erro = ex.Message
            End Select
            msg = ex.Message
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", msg, , , , "", Tamanhos_Dialogo_Modal.P, , Tela)
            Me.btnImprimir.IsEnabled = True

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Corporate
            ' Cost option fields only become the dialog's target; no error text is set on them.
            Select Case ex.Nome_Campo
                Case "Custo Venda"
                    Tela = Me.CMV
                Case "Custo Medio Venda"
                    Tela = Me.CMMV
                Case "Produto Gratis"
                    Tela = Protudo_Gratis
                Case "Taxa Administracao"
                    Tela = Taxa_Cartoes
            End Select
            msg = ex.Message
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", msg, , , , "", Tamanhos_Dialogo_Modal.P, , Tela)
            Me.btnImprimir.IsEnabled = True

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            Select Case ex.Nome_Campo
                Case "Filial Acesso"
                    Tela = Filial_Busca
                    Filial_Busca.Mensagem_Erro = ex.Message
            End Select
            msg = ex.Message
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", msg, , , , "", Tamanhos_Dialogo_Modal.P, , Tela)
            Me.btnImprimir.IsEnabled = True

        Catch msgErro As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", msgErro.Message)
            Me.btnImprimir.IsEnabled = True
        End Try
    End Sub
    Private Sub Controlador_Pesquisa_Concluida() Handles Controlador.Terminou_Pesquisas
        ' Set before the report opens, so focus returns to the print button afterwards.
        Relatorio.Retorno_Foco = btnImprimir
        Controlador.Abrir_Relatorio()
        Modulo_Animacoes.Ocultar_Tela(Tela_Espera, , , , , , )
        btnImprimir.IsEnabled = True
    End Sub

    Dim popUpOcupar As UC_Ajuda_Rel_Demonstrativo_Resultados
    Private Sub B_Ajuda_Rel_Demonstrativo_Resultados_Click(sender As Object, e As RoutedEventArgs) Handles B_Ajuda_Rel_Demonstrativo_Resultados.Click
        ' A new help popup is created only when none exists or the last one is closed, so repeated
        ' clicks do not stack popups.
        If popUpOcupar Is Nothing OrElse popUpOcupar.Situacao = JaltaRioPopup_Situacao.Fechado Then
            popUpOcupar = New UC_Ajuda_Rel_Demonstrativo_Resultados
            popUpOcupar.Mostrar(Me, B_Ajuda_Rel_Demonstrativo_Resultados)
        End If
    End Sub
    Dim popUpOcupar2 As UC_Ajuda_Rel_Demonstrativo_Resultados_Tabelas
    Private Sub B_Ajuda_Rel_Demonstrativo_Resultados_Tabelas_Click(sender As Object, e As RoutedEventArgs) Handles B_Ajuda_Rel_Demonstrativo_Resultados_Tabelas.Click
        If popUpOcupar2 Is Nothing OrElse popUpOcupar2.Situacao = JaltaRioPopup_Situacao.Fechado Then
            popUpOcupar2 = New UC_Ajuda_Rel_Demonstrativo_Resultados_Tabelas
            popUpOcupar2.Mostrar(Me, B_Ajuda_Rel_Demonstrativo_Resultados_Tabelas)
        End If
    End Sub

    Dim popUpOcupar3 As UC_Ajuda_Rel_Demonstrativo_Resultados_Filial
    Private Sub B_Ajuda_Rel_DR_Filial_Click(sender As Object, e As RoutedEventArgs) Handles B_Ajuda_Rel_DR_Filial.Click
        If popUpOcupar3 Is Nothing OrElse popUpOcupar3.Situacao = JaltaRioPopup_Situacao.Fechado Then
            popUpOcupar3 = New UC_Ajuda_Rel_Demonstrativo_Resultados_Filial
            popUpOcupar3.Mostrar(Me, B_Ajuda_Rel_DR_Filial)
        End If
    End Sub

    Private Sub Data_Ate_Data_Selecionada_Changed(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Data_Ate.Data_Selecionada_Changed
        ' Picking an end date clears both the error and the warning on the start date. The end
        ' date's own messages are left as they are.
        If Not String.IsNullOrEmpty(Data_De.Mensagem_Erro) Then
            Data_De.Mensagem_Erro = ""
            Data_De.Mensagem_Atencao = ""
        End If
    End Sub
End Class
