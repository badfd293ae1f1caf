' Holds the general fields of an operation record inside a parent Tela_Operacoes screen and passes
' most of the work to that parent and its Controlador. Tela_Pai must be set before any handler
' runs, because every handler reaches Controlador, Linha or the parent's buttons through it. Keys
' typed into the code field are filtered, and leaving that field asks the parent to edit the typed
' code unless focus went to certain parent buttons. Other handlers check for duplicate names,
' clear error flags, set movement defaults by operation type, and open lookups, help popups and a
' level-3 chart of accounts registration screen.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Dirty_Checker
Imports S9_Excecao.Excecoes
Imports S9_Funcoes
Imports S9_Recursos
Imports JaltaRioControls

''' <summary>
''' Interaction logic for UC_Operacoes_Geral.xaml
''' </summary>
Partial Public Class UC_Operacoes_Geral
    Inherits UserControl

    ''' <summary>
    ''' Set by Codigo_LostFocus so the next-code handler can tell whether moving focus to Nome
    ''' already ran the lost-focus logic.
    ''' </summary>
    Private _Entrou_LostFocus As Boolean = False
    Private _Tela_Pai As Tela_Operacoes
    Public Property Tela_Pai() As Tela_Operacoes
        Get
            Return _Tela_Pai
        End Get
        Set(ByVal value As Tela_Operacoes)
            _Tela_Pai = value
        End Set
    End Property

    ''' <summary>
    ''' Acts only when the code field is empty. It fetches the next code, filtered by Entrada_Saida
    ''' equal to the current operation type code, and then moves focus to Nome. If that focus change
    ''' raised no LostFocus on Codigo, the handler calls the logic directly, so the record still
    ''' loads exactly once.
    ''' </summary>
    Public Sub Codigo_Clicou_Proximo_Codigo(sender As Object, e As Windows.RoutedEventArgs) Handles Codigo.Clicou_Proximo_Codigo

        If Codigo.Text = "" Then
            _Tela_Pai.Controlador.Proximo_Codigo(999, "Codigo", False, 0, "Ordem_Filial", "Entrada_Saida = '" & Tela_Pai.Controlador.Codigo_Tipo_Operacao & "'", False)
            _Entrou_LostFocus = False
            Nome.Focus()
            If Not _Entrou_LostFocus Then Codigo_LostFocus()
        End If

    End Sub

    ''' <summary>
    ''' Text that is not numeric or is below 1 stops here, so blank or zero codes never load a
    ''' record. When focus went to New or Back, nothing loads. When focus went to Save, loading is
    ''' skipped only if Busca_Codigo_Repitido returns an empty string. Any other case falls through
    ''' to Editar.
    ''' </summary>
    Private Sub Codigo_LostFocus() Handles Codigo.LostFocus

        _Entrou_LostFocus = True
        If Not IsNumeric(Codigo.Text) Or Val(Codigo.Text) < 1 Then Exit Sub

        If TryCast(Keyboard.FocusedElement, Button) IsNot Nothing Then
            Select Case CType(Keyboard.FocusedElement, Button).Name
                Case Tela_Pai.B_Novo.Name
                    Exit Sub

                Case Tela_Pai.B_Gravar.Name
                    If Tela_Pai.Controlador.Busca_Codigo_Repitido(Val(Codigo.Text)) = String.Empty Then
                        Exit Sub

                    End If

                Case Tela_Pai.B_Voltar.Name
                    Exit Sub

            End Select
        End If

        ' The typed code is passed to Editar both as the key and as the third argument.
        _Tela_Pai.Editar(CLng(Codigo.Text), True, CLng(Codigo.Text), False)

    End Sub

    Private Sub Codigo_PreviewTextInput(ByVal sender As Object, ByVal e As TextCompositionEventArgs) Handles Codigo.PreviewTextInput

        ' An empty result from Verifica_Tecla_Integer marks the key as rejected. Setting Handled
        ' drops the character before the text box receives it.
        If Verifica_Tecla_Integer(CChar(e.Text), False) = "" Then e.Handled = True

    End Sub

    Private Sub Inativa_Checked(sender As Object, e As Windows.RoutedEventArgs) Handles Inativa.Checked, Inativa.Unchecked

        ' Checked and Unchecked both route here, so the parent always receives the box's current
        ' state.
        Tela_Pai.Sobe_Desce_Inativo(Inativa.IsChecked)

    End Sub

    Private Sub Nome_LostFocus(sender As Object, e As Windows.RoutedEventArgs) Handles Nome.LostFocus

        ' Nome_Nota is copied from Nome only while it is Nothing or empty, so a value already
        ' present is kept.
        If Tela_Pai.Controlador.Linha.Nome_Nota Is Nothing OrElse Tela_Pai.Controlador.Linha.Nome_Nota = "" Then Tela_Pai.Controlador.Linha.Nome_Nota = Nome.Text
        ' The duplicate-name check runs only while Linha.Ordem is 0 and the trimmed name has at
        ' least one character.
        If Tela_Pai.Controlador.Linha.Ordem = 0 AndAlso Nome.Text.Trim.Length Then
            Dim Nome_Repetido As String = Tela_Pai.Controlador.Busca_Nome_Repetido(Nome.Text)
            ' An empty result clears the parent screen's error messages. Any other result is the
            ' code already using the name, and it is shown as a warning on Nome.
            If Nome_Repetido = 0 OrElse Nome_Repetido.Trim.Length = 0 Then
                Call Limpa_Mensagens_Erro(Tela_Pai)

            Else
                Nome.Mensagem_Atencao = "O nome digitado já está em uso pelo código " & Nome_Repetido & "."

            End If
        End If

    End Sub

    Private _Ajuda_Plano_Contas As Ajuda_Plano_Contas
    Private Sub B_Ajuda_Plano_Contas_MouseUp(sender As Object, e As Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Plano_Contas.MouseUp

        ' A new popup is created only when none exists or the previous one is closed, so repeated
        ' clicks do not stack popups. Both statements after Then belong to the single-line If.
        If _Ajuda_Plano_Contas Is Nothing OrElse _Ajuda_Plano_Contas.Situacao = JaltaRioPopup_Situacao.Fechado Then _
            _Ajuda_Plano_Contas = New Ajuda_Plano_Contas() : _Ajuda_Plano_Contas.Mostrar(Me, B_Ajuda_Plano_Contas)

    End Sub

    Private Sub Plano3_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Plano3_Busca.Clicou_Lupa

        Tela_Pai.DChecker.Forcar_Carregar(True)
        Tela_Pai.Controlador.Detalhe_Plano_Contas3.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Planos de Contas Nível 3 - Busca", Plano3_Busca, , Plano3_Busca.Text, , , , , , , , Plano3_Busca)

    End Sub

    ''' <summary>
    ''' Each of the three uncheck handlers resets only its own controller error flag and clears the
    ''' message on Tipo_Operacao_Saida, and only when that flag was set.
    ''' </summary>
    Private Sub Dinheiro_Saida_Unchecked(sender As Object, e As Windows.RoutedEventArgs) Handles Dinheiro_Saida.Unchecked

        If Tela_Pai.Controlador.Ocorreu_Erro_Saida_Financeiro Then
            Tela_Pai.Controlador.Ocorreu_Erro_Saida_Financeiro = False
            Tipo_Operacao_Saida.Mensagem_Erro = ""
        End If

    End Sub

    Private Sub Estoque_Saida_Unchecked(sender As Object, e As Windows.RoutedEventArgs) Handles Estoque_Saida.Unchecked

        If Tela_Pai.Controlador.Ocorreu_Erro_Saida_Estoque Then
            Tela_Pai.Controlador.Ocorreu_Erro_Saida_Estoque = False
            Tipo_Operacao_Saida.Mensagem_Erro = ""
        End If

    End Sub

    Private Sub Estoque_Entrada_Unchecked(sender As Object, e As Windows.RoutedEventArgs) Handles Estoque_Entrada.Unchecked

        If Tela_Pai.Controlador.Ocorreu_Erro_Entrada_Estoque Then
            Tela_Pai.Controlador.Ocorreu_Erro_Entrada_Estoque = False
            Tipo_Operacao_Saida.Mensagem_Erro = ""
        End If

    End Sub

    Private Sub Tipo_Operacao_Saida_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Tipo_Operacao_Saida.SelectionChanged

        ' Skipped while the parent is loading, so loading a record keeps its stored movement
        ' flags.
        If Tela_Pai.Carregando Then _
            Exit Sub

        ' Balcony sales force both movements on. Revenda remittance, consignment remittance and PV
        ' turn stock movement off when the branch disallows effectivating PV or fiscal mode is
        ' running. Money movement is turned off only in fiscal mode. Other types leave both flags
        ' unchanged.
        If Tela_Pai.Controlador.Linha.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Venda_Balcao) Then
            Tela_Pai.Controlador.Linha.Movimenta_Dinheiro = True
            Tela_Pai.Controlador.Linha.Movimenta_Estoque = True

        Else
            If Tela_Pai.Controlador.Linha.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Remessas_Revenda) OrElse Tela_Pai.Controlador.Linha.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Remessas_Consig) _
                OrElse Tela_Pai.Controlador.Linha.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.PV) Then
                If Not Filial_Atual.Instancia.Permitir_Efetivar_PV Or Fiscal.Geral.Executando_Fiscal Then
                    Tela_Pai.Controlador.Linha.Movimenta_Estoque = False
                End If
                If Fiscal.Geral.Executando_Fiscal Then
                    Tela_Pai.Controlador.Linha.Movimenta_Dinheiro = False

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Declared WithEvents so the registration screen's Gravou_Plano3 and Fechou_Tela events reach
    ''' the handlers below.
    ''' </summary>
    Private WithEvents _Cad_Plano3 As PlanoContasNivel3Tela

    Private Sub B_Plano_Contas3_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles B_Plano_Contas3.Click

        Tela_Pai.DChecker.Forcar_Carregar(True)
        _Cad_Plano3 = New PlanoContasNivel3Tela(True, , "D")
        Exibir_Tela(_Cad_Plano3, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    Private Sub Cad_Plano3_Gravou(ByVal Registro As Plano_Contas3) Handles _Cad_Plano3.Gravou_Plano3

        If Registro IsNot Nothing Then
            ' Key, save value and detail text are assigned while Desabilita_Buscas is True, and
            ' the flag is lowered once all three are set.
            Tela_Pai.Controlador.Detalhe_Plano_Contas3.Desabilita_Buscas = True
            Tela_Pai.Controlador.Detalhe_Plano_Contas3.Valor_Chave = Registro.Codigo
            Tela_Pai.Controlador.Detalhe_Plano_Contas3.Valor_Salvar = Registro.Ordem
            Tela_Pai.Controlador.Detalhe_Plano_Contas3.Valor_Detalhe = Registro.Nome
            Tela_Pai.Controlador.Detalhe_Plano_Contas3.Desabilita_Buscas = False
        End If

        ' The screen is hidden whether or not a record came back, using the same 300 and 0
        ' arguments that showed it, and focus moves to Save. Closing without saving returns focus
        ' to the lookup field instead.
        Ocultar_Tela(_Cad_Plano3, 300, 0, True, Sub() Tela_Pai.B_Gravar.Focus(), False, Nothing)

    End Sub

    Private Sub Cad_Plano3_Fechou_Tela() Handles _Cad_Plano3.Fechou_Tela

        Ocultar_Tela(_Cad_Plano3, 300, 0, True, Sub() Plano3_Busca.Focus(), False, Nothing)

    End Sub

    Private _Ajuda_Importa_XML_Entrada As Ajuda_Importa_Xml
    Private Sub B_Ajuda_Importa_XML_Entrada_MouseUp(sender As Object, e As Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Importa_XML_Entrada.MouseUp

        If _Ajuda_Importa_XML_Entrada Is Nothing OrElse _Ajuda_Importa_XML_Entrada.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _Ajuda_Importa_XML_Entrada = New Ajuda_Importa_Xml
            _Ajuda_Importa_XML_Entrada.Mostrar(Me, B_Ajuda_Importa_XML_Entrada)

        End If

    End Sub

    Private _Ajuda_Dados_Importacao_Saida As Ajuda_Dados_Importacao
    Private Sub B_Ajuda_Dados_Importacao_Entrada_MouseUp(sender As Object, e As Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Dados_Importacao_Entrada.MouseUp

        ' Same pattern as the plan-of-accounts help: a popup is reopened only after the previous
        ' one has closed.
        If _Ajuda_Dados_Importacao_Saida Is Nothing OrElse _Ajuda_Dados_Importacao_Saida.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _Ajuda_Dados_Importacao_Saida = New Ajuda_Dados_Importacao
            _Ajuda_Dados_Importacao_Saida.Mostrar(Me, B_Ajuda_Dados_Importacao_Entrada)

        End If

    End Sub

    Private Sub Operacao_Fiscal_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Operacao_Fiscal.Clicou_Lupa

        Try
            ' A Campo_Incorreto for the field "Operação" is shown both as the field's error and in
            ' a dialog anchored on Operacao_Fiscal. The same exception for any other field is
            ' caught and left without a message.
            Tela_Pai.Controlador.Detalhe_Operacao_Fiscal.Selecionar(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Operações de Saída - Busca", Operacao_Fiscal_Nome)

        Catch Ex As Validacao.Campo_Incorreto
            If Ex.Nome_Campo = "Operação" Then
                Operacao_Fiscal.Mensagem_Erro = Ex.Message
                Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", Ex.Message, , , , , Tamanhos_Dialogo_Modal.Media, , Operacao_Fiscal)
            End If

        End Try

    End Sub

End Class
