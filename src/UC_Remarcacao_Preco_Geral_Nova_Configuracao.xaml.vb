' A WPF user control for editing one price-remarking rule that belongs to the parent screen's
' current configuration. It reuses the parent controller's rule controller, and a dirty checker
' watches the control so the save button is enabled only while there are edits. Saving runs
' through the save button's validation event: the controller writes the row, and validation
' exceptions are mapped to the matching field's error text and focus target. The New and Back
' actions, and their F5 and Escape shortcuts, ask before discarding edits. A calculate button
' writes a sample result into the parent controller.
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRio_Funcoes
Imports S9_Excecao
Imports System.Windows.Input
Imports S9_Funcoes
Imports S9_Classe_Dados

Partial Public Class UC_Remarcacao_Preco_Geral_Nova_Configuracao

    Private _Tela_Pai As Tela_Remarcacao_Preco

    ''' <summary>
    ''' Captured once in the constructor from the parent's Controlador_Regras; its Linha is the rule
    ''' row being edited, which the calculation and combo handlers read through the parent's path.
    ''' </summary>
    Private _Controlador As S9_Classes.Classe_Remarcacao_Preco_Regra

    Public Sub New(ByVal Tela_Pai As Tela_Remarcacao_Preco)

        MyBase.New

        Me.InitializeComponent()

        _Tela_Pai = Tela_Pai

        _Controlador = Tela_Pai.Controlador.Controlador_Regras

        ' The checker is created after InitializeComponent, so its container already holds the
        ' controls. Start is called again after each save and after each new row.
        Me._DChecker = New S9_DirtyChecker.DirtyChecker()

        Me._DChecker.Container = Me

        Me._DChecker.Start()

    End Sub

    Private WithEvents _DChecker As S9_DirtyChecker.DirtyChecker

#Region "Botões"
    ''' <summary>
    ''' On success this exits before the dialog. Every failure sets e.Ocorreu_Erro, which reports
    ''' the failure to the button, and falls through to Dialogo.Exibir with the message and the
    ''' control to focus.
    ''' </summary>
    Private Sub B_Adicionar_Remarca_Preco_Nova_Configuracao_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Adicionar_Remarca_Preco_Nova_Configuracao.Valida_Gravacao

        Dim Mensagem_Erro As String = ""
        Dim Controle_Foco As Control = B_Adicionar_Remarca_Preco_Nova_Configuracao
        Dim Primeira_validacao As Boolean = _Controlador.Linha.Ordem = 0

        Try
            _Controlador.Gravar_Linha()
            B_Novo_Remarca_Preco_Nova_Configuracao.Focus()
            ' After a save, the product list controller is reinitialised and the dirty checker is
            ' restarted for the saved row.
            _Tela_Pai.Controlador.Inicializa_Controlador_Lista_Produtos()
            _DChecker.Start()
            ' In corporate mode the control stays open and the rules for the parent's current
            ' configuration are reloaded by its Ordem. Otherwise the control is hidden and focus
            ' moves to the parent's Remarcar button.
            If S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate Then
                _Controlador.Pesquisar(_Tela_Pai.Controlador.Linha.Ordem)
            Else
                Modulo_Animacoes.Ocultar_Tela(Me, 200, 0, True, Sub()
                                                                    _Tela_Pai.B_Remarcar.Focus()
                                                                End Sub, False, Nothing)
            End If

            'Log
            Dim Descricao As String = "Alterou configuração " & _Tela_Pai.Controlador.Linha.Nome & " - Ordem " & _Tela_Pai.Controlador.Linha.Ordem
            ' The log entry is written only after a successful save.
            Util.Log.Log.Escrever(Util.Log.Enum.Modulo.Preco, Util.Log.Enum.Telas.Remarcacao_Preco, Util.Log.Enum.Acao_INTERMEDIARIO.Nenhuma, Descricao)
            Exit Sub
        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True
            Mensagem_Erro = ex.Message

            ' Maps the validation field name to its control. A name not listed here still shows
            ' the message, but focus stays on the save button. "Tabela Origem" and "Tabela" both
            ' point to the origin combo.
            Select Case ex.Nome_Campo
                Case "Preços"
                    Fator_Preco.Mensagem_Erro = Mensagem_Erro
                    Controle_Foco = Fator_Preco
                Case "Percentual/Valor"
                    Tipo_Valor.Mensagem_Erro = Mensagem_Erro
                    Controle_Foco = Tipo_Valor
                Case "Valor"
                    ' Every occurrence of "Valor" in the message is replaced by the label's
                    ' current text, so the message names the field as it is labelled on screen.
                    Mensagem_Erro = Mensagem_Erro.Replace("Valor", Label_Valor.Text)
                    Valor.Mensagem_Erro = Mensagem_Erro
                    Controle_Foco = Valor
                Case "Tabela Origem", "Tabela"
                    Tabela_Origem.Mensagem_Erro = Mensagem_Erro
                    Controle_Foco = Tabela_Origem
                Case "Tabela Destino"
                    Tabela_Destino.Mensagem_Erro = Mensagem_Erro
                    Controle_Foco = Tabela_Destino
            End Select

        Catch ex As Excecoes.Validacao.Campo_Incorreto
            e.Ocorreu_Erro = True

            ' Only "Tabelas Iguais" is handled: both combos get the message and focus goes to the
            ' origin. Any other Campo_Incorreto leaves Mensagem_Erro empty for the dialog.
            Select Case ex.Nome_Campo
                Case "Tabelas Iguais"
                    Mensagem_Erro = ex.Message
                    Tabela_Origem.Mensagem_Erro = Mensagem_Erro
                    Controle_Foco = Tabela_Origem
                    Tabela_Destino.Mensagem_Erro = Mensagem_Erro
            End Select

        Catch ex As Exception
            ' Any other exception shows its message, and focus returns to the save button.
            e.Ocorreu_Erro = True
            Mensagem_Erro = ex.Message

        End Try

        Dialogo.Exibir(_Tela_Pai.Tela_Raiz, Grid_Tela_Em_Si_Remarca_Preco_Nova_Configuracao, "Atenção", Mensagem_Erro, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Medio, Nothing, Controle_Foco, Nothing, "", TextAlignment.Center, False, True, False)

    End Sub

    ''' <summary>
    ''' Also reached through F5. If the user declines to discard edits, the row is kept unchanged.
    ''' </summary>
    Private Sub B_Novo_Remarca_Preco_Nova_Configuracao_Click() Handles B_Novo_Remarca_Preco_Nova_Configuracao.Click

        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Adicionar_Remarca_Preco_Nova_Configuracao, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub

        Funcoes.Limpa_Mensagens_Erro(Me)

        'Pausando o dirty checker para não haver problemas quando os controles se validarem.
        Me._DChecker.Pausado = True
        ' The checker stays paused while Nova_Linha replaces the row, so the controls revalidating
        ' against the new row do not count as edits.
        _Controlador.Nova_Linha(_Tela_Pai.Controlador.Linha.Ordem)
        Me._DChecker.Start()

        Fator_Preco.Focus()

    End Sub

    ''' <summary>
    ''' Also reached through Escape. After hiding, focus moves to the next element in corporate
    ''' mode; otherwise it moves to the parent list's PART_Adicionar.
    ''' </summary>
    Private Sub B_Voltar_Remarca_Preco_Nova_Configuracao_Click() Handles B_Voltar_Remarca_Preco_Nova_Configuracao.Click

        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Adicionar_Remarca_Preco_Nova_Configuracao, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub

        Modulo_Animacoes.Ocultar_Tela(Me, 200, 0, True, Sub()
                                                            If S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate Then
                                                                Me._Tela_Pai.MoveFocus(New Input.TraversalRequest(FocusNavigationDirection.Next))
                                                            Else
                                                                _Tela_Pai.UC_Remarcacao_Preco_Geral.PART_Adicionar.Focus()
                                                            End If
                                                        End Sub, False, Nothing)

    End Sub
#End Region

    Private Sub UC_Remarcacao_Preco_Geral_Nova_Configuracao_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front and reset only for other keys, so F2, F5 and Escape never bubble
        ' further, even when F2 does nothing.
        e.Handled = True

        Select Case e.Key

            Case Key.F2 'Gravar

                ' F2 saves only while the button is enabled, that is, while the checker reports
                ' edits. Focus moves to the button before Gravar.
                If (Me.B_Adicionar_Remarca_Preco_Nova_Configuracao.IsEnabled) Then
                    Me.B_Adicionar_Remarca_Preco_Nova_Configuracao.Focus()
                    Me.B_Adicionar_Remarca_Preco_Nova_Configuracao.Gravar(False)
                End If

            Case Key.F5 'Novo

                B_Novo_Remarca_Preco_Nova_Configuracao_Click()

            Case Key.Escape

                B_Voltar_Remarca_Preco_Nova_Configuracao_Click()

            Case Else
                e.Handled = False

        End Select

    End Sub

    ''' <summary>
    ''' Computes a sample price from the rule into the parent's Valor_Calculado_Exemplo. Example:
    ''' Valor_Atual_Exemplo 50 with a 10 percent increase gives 50 + 50*10/100*1 = 55. A value-mode
    ''' decrease of 10 gives 40.
    ''' </summary>
    Private Sub B_Calcular_Remarca_Preco_Nova_Configuracao_Click(sender As Object, e As RoutedEventArgs) Handles B_Calcular_Remarca_Preco_Nova_Configuracao.Click

        Dim Multiplicador As Integer = 0

        Dim Casas_Decimais As String = "0.00"
        Dim Arredonda_Decimal As Integer = 0

        With _Tela_Pai.Controlador

            .Valor_Calculado_Exemplo = 0

            ' Multiplicador stays 0 when Aum_Dim is neither increase nor decrease, so the sample
            ' equals the current value.
            If .Controlador_Regras.Linha.Aum_Dim = S9_Ambiente.Enumerador.Fator_Preco.Aumento.Ler_Codigo() Then
                Multiplicador = 1
            ElseIf .Controlador_Regras.Linha.Aum_Dim = S9_Ambiente.Enumerador.Fator_Preco.Diminuicao.Ler_Codigo() Then
                Multiplicador = -1
            End If

            If .Controlador_Regras.Linha.Perc_Val = S9_Ambiente.Enumerador.Tipo_Valor.Percentual.Ler_Codigo() Then

                .Valor_Calculado_Exemplo = .Valor_Atual_Exemplo + ((.Valor_Atual_Exemplo * .Controlador_Regras.Linha.Valor) / 100 * Multiplicador)

            Else

                .Valor_Calculado_Exemplo = .Valor_Atual_Exemplo + (.Controlador_Regras.Linha.Valor * Multiplicador)

            End If

            ' Rounding uses the rule's Arredonda_Valor before the clamp.
            Funcoes.Financeiras_Matematicas.Arredonda_Valor(.Valor_Calculado_Exemplo, .Controlador_Regras.Linha.Arredonda_Valor)

            ' A decrease larger than the current price, such as 50 minus 60, ends at 0 instead of
            ' -10.
            If .Valor_Calculado_Exemplo < 0 Then

                .Valor_Calculado_Exemplo = 0

            End If

            ' Virgula is the value Mod 1. For example, 8.005 gives 8.005 Mod 1 = 0.005.
            Dim Virgula As Decimal = CDec(.Valor_Calculado_Exemplo Mod 1)
            Dim Numero_Formatado As String

            ' Formatting to three decimals and parsing back trims the fraction to three places
            ' before it is compared with 0.005.
            Numero_Formatado = Format(Virgula, "###,##0.000")
            Virgula = CDec(Numero_Formatado)

            ' For a half-cent fraction, the value is scaled by 100, reduced to Parte_Inteira as an
            ' Integer, and divided back by 100.
            If Virgula = 0.005 Then

                .Valor_Calculado_Exemplo *= 100
                Arredonda_Decimal = CType(.Valor_Calculado_Exemplo, Double).Parte_Inteira
                .Valor_Calculado_Exemplo = Arredonda_Decimal / 100

            End If

        End With

    End Sub

    ''' <summary>
    ''' One handler serves both combos, so the control Name picks which rule field sets the
    ''' selection. Nothing happens when the DataContext becomes Nothing.
    ''' </summary>
    Private Sub Tabela_Destino_Origem_DataContextChanged(ByVal sender As System.Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles Tabela_Origem.DataContextChanged, Tabela_Destino.DataContextChanged

        Dim Controle As JaltaRioControls.JaltaRioComboBox = CType(sender, JaltaRioControls.JaltaRioComboBox)

        If Controle.DataContext IsNot Nothing Then

            Controle.ItemsSource = _Tela_Pai.Controlador.Lista_Tabelas_Preco

            If Controle.Name = "Tabela_Origem" Then
                Controle.SelectedValue = _Tela_Pai.Controlador.Controlador_Regras.Linha.Ordem_Tabela_Origem
            End If

            If Controle.Name = "Tabela_Destino" Then
                Controle.SelectedValue = _Tela_Pai.Controlador.Controlador_Regras.Linha.Ordem_Tabela_Destino
            End If

        End If

    End Sub

    Private Sub Fator_Preco_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Fator_Preco.SelectionChanged
        ' Changing the price factor clears any error shown on Valor.
        Me.Valor.Mensagem_Erro = String.Empty
    End Sub

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' Keeps the save button enabled exactly while the checker reports unsaved changes.
        Me.B_Adicionar_Remarca_Preco_Nova_Configuracao.IsEnabled = e.Dirty
    End Sub

    Private Sub Tabela_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Tabela_Origem.SelectionChanged, Tabela_Destino.SelectionChanged
        ' Both table errors are cleared together because "Tabelas Iguais" sets the message on both
        ' combos.
        Me.Tabela_Destino.Mensagem_Erro = String.Empty
        Me.Tabela_Origem.Mensagem_Erro = String.Empty
    End Sub

End Class
