' Drives a report screen: the user picks a Filial, a table and up to six date periods, and the
' screen prints a report through a controller object. The constructor makes that controller the
' DataContext, so bindings read from it, and has it add its tables. Printing has the controller
' validate, writes a log entry, then shows a wait overlay while the controller runs its search.
' The controller's Terminou_Pesquisas event hides the overlay, so the print button stays disabled
' from the click until that event or a caught error. Adding and removing periods go through the
' controller, and errors are shown on the matching input.
Imports System.Windows
Imports System.Windows.Input
Imports Xceed.Wpf.DataGrid
Imports S9_Funcoes.Funcoes
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports S9_Excecao.Excecoes.Validacao

Public Class Tela_Rel_Demonstrativo_Resultado_Periodo
	Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region "Declarações"

    ''' <summary>
    ''' WithEvents is required for the Handles clause on Controlador_Pesquisa_Concluida to receive
    ''' Terminou_Pesquisas.
    ''' </summary>
    Public WithEvents Controlador As New S9_Classes.Classe_Demonstrativo_Resultado_Periodo_Relatorio
    ''' <summary>
    ''' A single overlay instance is reused for every print: shown in btnImprimir_Click and hidden
    ''' when the search finishes.
    ''' </summary>
    Dim Tela_Espera As New Espera_Circular

#End Region

#Region "Construtores"

	Public Sub New()
		InitializeComponent()
		DataContext = Controlador
		' Runs once per screen instance, after the controller is bound.
		Controlador.Adiciona_Tabelas()
	End Sub

#End Region

    Private Sub Tela_Rel_Demonstrativo_Resultado_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Every key starts as handled and unlisted keys and P without Ctrl are released.
        e.Handled = True
        ' The bitwise test lets Ctrl+Shift+P count as Ctrl+P too.
        Dim CTRL As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key
            Case Key.P
                If CTRL Then
                    ' The button is disabled while a print is running, so this check stops the
                    ' shortcut from starting a second print.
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

    Private Sub Tela_Rel_Demonstrativo_Resultado_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local keeps its value across Loaded events of this instance. WPF raises Loaded
        ' again when the element re-enters the tree, so focus moves to Filial_Busca only the first
        ' time.
        Static jaFoiPrimeiroCarregamento As Boolean = False

        If jaFoiPrimeiroCarregamento Then
            Exit Sub
        End If

        jaFoiPrimeiroCarregamento = True

        Filial_Busca.Focus()
    End Sub

#Region "Botões Tela"

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' When the screen is not docked, double-clicks on the control buttons are swallowed. When
        ' it is docked, they pass through.
        If Not Acoplado Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

#End Region

#Region "Filial"

    Private Sub Filial_Busca_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Filial_Busca.Clicou_Lupa
        ' The current text of the field seeds the search.
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Filial_Busca, , Filial_Busca.Text)
    End Sub

#End Region

#Region "Relatórios"
    Private Sub btnImprimir_Click() Handles btnImprimir.Click

        ' Every failure branch below turns the button back on. On success it stays off until
        ' Terminou_Pesquisas arrives.
        btnImprimir.IsEnabled = False

        Dim Controle_Validacao As Object = Nothing
        Dim Criar_Log As String = ""
        ' Clears error messages left on the whole screen by an earlier attempt.
        Limpa_Mensagens_Erro(Me)


        Try
            Controlador.Validar()

            Criar_Log = "Imprimiu relatório"
            ' The log entry is written only after validation has passed.
            Util.Log.Log.Escrever(Util.Log.Enum.Modulo.Relatorios, Util.Log.Enum.Telas.Relatório_Demonstrativo_Resultado_Periodo, Util.Log.Enum.Acao_INTERMEDIARIO.Imprimir, Criar_Log)

            ' The search runs as a lambda under the overlay. Its completion is reported through
            ' the controller's event, not here.
            Modulo_Animacoes.Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, , , , True, Sub() Controlador.Pesquisar_Resultados(), ,)

        Catch ex_COR As Campo_Obrigatorio_Branco
            ' Nome_Campo picks the control to mark and hand to the dialog. "Datas" marks only
            ' Data_Inicial. Any other name leaves Controle_Validacao Nothing, so the dialog gets
            ' no control.
            Select Case ex_COR.Nome_Campo
                Case "Filial" : Controle_Validacao = Filial_Busca : Filial_Busca.Mensagem_Erro = ex_COR.Message
                Case "Datas" : Controle_Validacao = Data_Inicial : Data_Inicial.Mensagem_Erro = ex_COR.Message
                Case "Tabela" : Controle_Validacao = cbo_Tabela : cbo_Tabela.Mensagem_Erro = ex_COR.Message
            End Select
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex_COR.Message, , , , , Tamanhos_Dialogo_Modal.Medio, , Controle_Validacao)
            btnImprimir.IsEnabled = True
        Catch exCI As Campo_Incorreto
            Select Case exCI.Nome_Campo
                ' Only "Filial Acesso" is mapped; other field names just show the dialog.
                Case "Filial Acesso" : Controle_Validacao = Filial_Busca : Filial_Busca.Mensagem_Erro = exCI.Message
            End Select
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", exCI.Message, , , , , Tamanhos_Dialogo_Modal.Medio, , Controle_Validacao)
            btnImprimir.IsEnabled = True
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, , , , , Tamanhos_Dialogo_Modal.Medio)
            btnImprimir.IsEnabled = True
        End Try

    End Sub


    Private Sub Controlador_Pesquisa_Concluida() Handles Controlador.Terminou_Pesquisas

        Modulo_Animacoes.Ocultar_Tela(Tela_Espera)
        ' Makes btnImprimir the Retorno_Foco of Relatorio.
        Relatorio.Retorno_Foco = btnImprimir

        btnImprimir.IsEnabled = True

    End Sub

#End Region

#Region "Ajudas"

    Dim popup_Ajuda_Rel_Demonstrativo_Resultados As UC_Ajuda_Rel_Demonstrativo_Resultados
    Private Sub B_Ajuda_Rel_Demonstrativo_Resultados_Click(sender As Object, e As RoutedEventArgs) Handles B_Ajuda_Rel_Demonstrativo_Resultados.Click
        ' A new popup is created only when none exists or the current one is closing, so repeated
        ' clicks do not stack copies.
        If popup_Ajuda_Rel_Demonstrativo_Resultados Is Nothing OrElse popup_Ajuda_Rel_Demonstrativo_Resultados.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechando Then
            popup_Ajuda_Rel_Demonstrativo_Resultados = New UC_Ajuda_Rel_Demonstrativo_Resultados
            popup_Ajuda_Rel_Demonstrativo_Resultados.Mostrar(Me, B_Ajuda_Rel_Demonstrativo_Resultados)
        End If
    End Sub

    Dim popup_Ajuda_Rel_Demonstrativo_Resultados_Tabelas As UC_Ajuda_Rel_Demonstrativo_Resultados_Tabelas
    Private Sub B_Ajuda_Rel_Demonstrativo_Resultados_Tabelas_Click(sender As Object, e As RoutedEventArgs) Handles B_Ajuda_Rel_Demonstrativo_Resultados_Tabelas.Click
        If popup_Ajuda_Rel_Demonstrativo_Resultados_Tabelas Is Nothing OrElse popup_Ajuda_Rel_Demonstrativo_Resultados_Tabelas.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechando Then
            popup_Ajuda_Rel_Demonstrativo_Resultados_Tabelas = New UC_Ajuda_Rel_Demonstrativo_Resultados_Tabelas
            popup_Ajuda_Rel_Demonstrativo_Resultados_Tabelas.Mostrar(Me, B_Ajuda_Rel_Demonstrativo_Resultados_Tabelas)
        End If
    End Sub

    Dim popup_Ajuda_Rel_DR_Filial As UC_Ajuda_Rel_Demonstrativo_Resultados_Filial
    Private Sub B_Ajuda_Rel_DR_Filial_Click(sender As Object, e As RoutedEventArgs) Handles B_Ajuda_Rel_DR_Filial.Click
        If popup_Ajuda_Rel_DR_Filial Is Nothing OrElse popup_Ajuda_Rel_DR_Filial.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechando Then
            popup_Ajuda_Rel_DR_Filial = New UC_Ajuda_Rel_Demonstrativo_Resultados_Filial
            popup_Ajuda_Rel_DR_Filial.Mostrar(Me, B_Ajuda_Rel_DR_Filial)
        End If
    End Sub

#End Region

#Region "Períodos"

    Private Sub btnInserir_Click(sender As Object, e As RoutedEventArgs) Handles btnInserir.Click
        ' Errors that match no field hand btnImprimir to the dialog.
        Dim Controle_Validacao As Object = btnImprimir

        ' The cap is six periods. With five listed, the insert proceeds and makes six; the next
        ' click stops here.
        If Lista_Periodos.Items.Count = 6 Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "É possivel adicionar apenas seis periodos.", , , , , Tamanhos_Dialogo_Modal.Medio, , btnInserir)
            Exit Sub
        End If

        Try
            Controlador.Adicionar_Periodo()
            ' After a successful add, only the errors inside Grid_Listbox are cleared.
            Limpa_Mensagens_Erro(Grid_Listbox)
        Catch ex_COR As Campo_Obrigatorio_Branco
            Select Case ex_COR.Nome_Campo
                ' Each missing date marks its own input and becomes the control handed to the
                ' dialog.
                Case "Data Inicial" : Controle_Validacao = Data_Inicial : Data_Inicial.Mensagem_Erro = ex_COR.Message
                Case "Data Final" : Controle_Validacao = Data_Final : Data_Final.Mensagem_Erro = ex_COR.Message
            End Select
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex_COR.Message, , , , , Tamanhos_Dialogo_Modal.Medio, , Controle_Validacao)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, , , , , Tamanhos_Dialogo_Modal.Medio, , Controle_Validacao)
        End Try

    End Sub


    Private Sub btnRemove_Click(sender As Object, e As RoutedEventArgs) Handles btnRemove.Click

        ' An empty list and an empty selection each get their own message before any call to the
        ' controller.
        If Lista_Periodos.Items.Count = 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Não existe nenhum período na lista para remover.", , , , , Tamanhos_Dialogo_Modal.Medio, , btnRemove)
            Exit Sub
        End If

        If Lista_Periodos.SelectedItems.Count = 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione ao menos um item para remover.", , , , , Tamanhos_Dialogo_Modal.Medio, , btnRemove)
            Exit Sub
        End If

        Dim Controle_Validacao As Object = btnImprimir

        Try
            ' Each selected item is cast to Periodos and copied into a new list first, so removal
            ' does not change the collection being read.
            Dim Lista = (From Q As Periodos In Lista_Periodos.SelectedItems
                         Select Q).ToList
            Controlador.Remover_Periodo(Lista)

        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, , , , , Tamanhos_Dialogo_Modal.Medio, , Controle_Validacao)
        End Try
    End Sub

#End Region

End Class
