' Screen listing receivable installments, from which the selected rows are printed as a duplicate
' invoice or sent for bank slip generation. Buttons and Alt shortcuts start the two flows, and
' Escape or the back button raises Fechou_Tela and then hides the screen. Invoice printing fills
' the report header from the current company and branch and passes the grid's selection straight
' to the report. Slip generation drops non-slip rows from the selection, runs Classe_Gera_Boletos
' on a worker thread and feeds its progress, success and error callbacks back to the UI through
' the Dispatcher, behind a wait indicator.
Imports System.Windows.Media.Effects
Imports System.Windows.Controls.Primitives

Imports System.Data.Entity.Core.Objects
Imports System.Windows
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports JaltaRio_Funcoes


Public Class Tela_Recebimento_Avulso_Parcelas

    Public Event Fechou_Tela()

    ''' <summary>
    ''' The event is raised before the hide call, so listeners are notified while the screen is
    ''' still visible.
    ''' </summary>
    Private Sub Fechar_Tela()
        RaiseEvent Fechou_Tela()
        Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)
    End Sub

    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click
        Fechar_Tela()
    End Sub

    ''' <summary>
    ''' Handled starts as True, so every key reaching a Case below is consumed; only the Case Else
    ''' branch lets other keys pass to the rest of the window.
    ''' </summary>
    Private Sub Tela_Recebimento_Avulso_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyDown
        e.Handled = True

        ' While Alt is held, WPF reports the key as Key.System and puts the real key in SystemKey,
        ' so Alt+F arrives here as Key.F rather than Key.System.
        Dim Key = CType(If(e.Key = Input.Key.System, e.SystemKey, e.Key), Input.Key)

        ' The modifier state is read from the keyboard device, not from the event, so Alt counts
        ' if it is down at the moment the key is processed.
        Dim Alt As Boolean = (System.Windows.Input.Keyboard.PrimaryDevice.Modifiers And
                              Input.ModifierKeys.Alt) = Input.ModifierKeys.Alt

        Select Case Key
            Case Input.Key.F
                If Alt And B_Emite_Fatura.IsEnabled Then B_Emite_Fatura_Click()

            Case Input.Key.B
                If Alt And B_Emite_Boleto_Laser.IsEnabled Then B_Emite_Boleto_Laser_Click()

            Case Input.Key.Escape
                ' Focus moves to the back button first, so focus is off any field being edited
                ' before the screen hides.
                B_Voltar.Focus()
                Fechar_Tela()

            Case Else
                e.Handled = False
        End Select

    End Sub

#Region "Inicialização"


    ''' <summary>
    ''' Loaded can fire again each time the screen is put back into the visual tree, so this flag
    ''' limits the initial focus move to the first load.
    ''' </summary>
    Dim _initialFocusSet As Boolean
    ''' <summary>
    ''' Se ja tiver rodado o loaded da tela, nao roda novamente.
    ''' </summary>
    Private Sub Tela_Recebimento_Avulso_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        If _initialFocusSet Then Exit Sub
        _initialFocusSet = True

        ' Sends focus to the next focusable element in tab order after the screen itself, giving
        ' the user a field to type in without clicking.
        MoveFocus(New Input.TraversalRequest(Input.FocusNavigationDirection.Next))
    End Sub

#End Region

    Private Sub B_Carne_Click(sender As Object, e As RoutedEventArgs) Handles B_Carne.Click

    End Sub

    Private Sub B_Emite_Boleto_Laser_Click() Handles B_Emite_Boleto_Laser.Click

        Inicia_Geracao_Boleto(DataGrid_Resultados.SelectedItems, DataGrid_Resultados)

    End Sub

    Private Sub B_Emite_Fatura_Click() Handles B_Emite_Fatura.Click

        ' This is the grid's live SelectedItems collection, not a copy, so the report receives
        ' exactly the rows selected at click time.
        Dim Lista_Contas_DataGrid As IList =
            DataGrid_Resultados.SelectedItems

        Dim Rel = New Relatorio_Emissao_Duplicata

        Rel.empresa.Text = Ambiente.Sistema.Nome_Empresa
        Rel.Endereco_Filial.Text = Ambiente.Filial_Atual.Instancia.Endereco & ", " & Ambiente.Filial_Atual.Instancia.Numero
        Rel.Cidade_Estado.Text = Ambiente.Filial_Atual.Instancia.Cidade & "/" & Ambiente.Filial_Atual.Instancia.UF
        Rel.Cnpj_Filial.Text = Ambiente.Filial_Atual.Instancia.CNPJ
        Rel.Fone.Text = Ambiente.Filial_Atual.Instancia.Telefone
        Rel.Inscricao.Text = Ambiente.Filial_Atual.Instancia.IE
        ' The print date comes from the database server clock exposed by the DataContext, not the
        ' local machine, and only its date part is used.
        Rel.data.Text = CType(DataContext, Classe_Recebimento_Avulso).MSSQL_GetDate.Date

        ' Distinct keeps the order of the selection, so this is the billing city of the first
        ' selected account, or Nothing when nothing is selected.
        Dim Varios = (From Conta As View_Financeiro_Contas_Busca In
                          (From Conta In Lista_Contas_DataGrid Select CType(Conta, View_Financeiro_Contas_Busca))
                      Select Conta.Cidade_Cli_For_Cob).Distinct.FirstOrDefault

        ' With a non-blank billing city, every row is printed with its billing address. For
        ' example, if the first selected row has billing city "Niterói", all rows use the _Cob
        ' fields. If that city is blank or empty, the report's default address fields are used for
        ' all rows, even when later rows do have a billing address.
        If Not String.IsNullOrWhiteSpace(Varios) Then

            Rel.Endereco_Cli_For.DataField = "Endereco_Cli_For_Cob"
            Rel.Municipio_Cli_For.DataField = "Cidade_Cli_For_Cob"
            Rel.UF_Cli_For.DataField = "UF_Cli_For_Cob"
            Rel.Cep_Cli_For.DataField = "Cep_Cli_For_Cob"
            Rel.Praca_Pagto.DataField = "Cidade_Cli_For_Cob"

        End If

        Relatorio.Aplica_Imagem(Rel.Imagem, Rel.Imagem.Location, Rel.Imagem.Size)

        Relatorio.Abrir(Lista_Contas_DataGrid, Rel, False, Nothing, Nothing, "Shop Control 9", False)

    End Sub


#Region "Roteadores Mensagens"

    ''' <summary>
    ''' Boleto rows are filtered here and their Ordem values are passed on as account ids.
    ''' Non-boleto rows are counted and removed from the list passed in, and for the grid's
    ''' SelectedItems this deselects them.
    ''' </summary>
    Private Sub Inicia_Geracao_Boleto(ByVal Lista_Contas_DataGrid As IList, _
                                      ByVal ReturnFocusTarget As UIElement)

        ' Captured by the success callback; the count is fixed before generation starts, so the
        ' callback always reads the final value.
        Dim IgnoredCount As Integer

        Dim WaitIndicator As New Espera_Circular

        WaitIndicator.Mensagem.Text = ""
        WaitIndicator.Mensagem_Auxilixar.Text = "Iniciando ..."
        WaitIndicator.Mensagem_Auxilixar.Visibility = Visibility.Visible

        ' The wait indicator is shown before any callback is created, because each callback later
        ' hides this same instance.
        Exibir_Tela(WaitIndicator, Tela_Raiz, Tela_Em_Si, True, 50, 0, True, Nothing, Nothing, True, Nothing)

        ' The generator calls back from its worker thread, so each callback queues its UI work
        ' with BeginInvoke instead of touching controls directly.
        Dim OnBoletoError = Sub(Erros As List(Of String))

                                Dispatcher.BeginInvoke(Sub()

                                                           Ocultar_Tela(WaitIndicator, 50, 0, True, Nothing, False, Nothing)

                                                           ' The indicator is hidden even when the list is
                                                           ' empty, but the dialog only appears when at least
                                                           ' one message was reported.
                                                           If Erros.Count > 0 Then

                                                               Dialogo.Exibir(Tela_Raiz,
                                                                              Tela_Em_Si,
                                                                              "Atenção",
                                                                              "Ocorreram os seguintes erros:" &
                                                                              vbNewLine & vbNewLine &
                                                                              String.Join(vbNewLine, Erros),
                                                                              Nothing,
                                                                              Nothing,
                                                                              False,
                                                                              "",
                                                                              Tamanhos_Dialogo_Modal.MD,
                                                                              Nothing,
                                                                              ReturnFocusTarget,
                                                                              Nothing,
                                                                              "",
                                                                              TextAlignment.Center,
                                                                              False,
                                                                              True,
                                                                              False)

                                                           End If

                                                       End Sub)

                            End Sub

        Dim OnBoletoSuccess = Sub(Boletos As Classe_Gera_Boletos)

                                  Dispatcher.BeginInvoke(Sub()

                                                             ' The slips are opened before the indicator hides,
                                                             ' and the ignored-rows warning returns focus to the
                                                             ' element passed as ReturnFocusTarget.
                                                             Boletos.Abrir_Boletos()

                                                             Ocultar_Tela(WaitIndicator, 300, 0, True, Nothing, False, Nothing)

                                                             If IgnoredCount > 0 Then _
                                                                 Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção",
                                                                                IgnoredCount & " conta(s) ignorada(s) por não ser do tipo boleto.",
                                                                                Nothing,
                                                                                Nothing,
                                                                                False,
                                                                                "",
                                                                                Tamanhos_Dialogo_Modal.MD,
                                                                                Nothing,
                                                                                ReturnFocusTarget,
                                                                                Nothing,
                                                                                "",
                                                                                TextAlignment.Center,
                                                                                False,
                                                                                True,
                                                                                False)

                                                         End Sub)

                              End Sub


        ' Porcentagem_Concluida fills the large label and the position and total fill the helper
        ' line, e.g. 40, 2, 5 shows "40%" and "Gerando 2 de 5 boletos.".
        Dim OnBoletoProgress = Sub(Porcentagem_Concluida As Integer, Posicao_Atual As Integer, Total As Integer)

                                   Dispatcher.BeginInvoke(Sub()

                                                              WaitIndicator.Mensagem.Text = Porcentagem_Concluida & "%"

                                                              WaitIndicator.Mensagem_Auxilixar.Text = "Gerando " & Posicao_Atual & " de " & Total & " boletos."

                                                          End Sub)

                               End Sub

        Dim Lista_Contas As New List(Of Integer)

        ' The loop runs backwards so RemoveAt does not shift rows still to be checked. With three
        ' rows and only index 1 not a slip, visiting 2, 1, 0 removes index 1 and index 0 stays in
        ' place.
        For i As Integer = Lista_Contas_DataGrid.Count - 1 To 0 Step -1

            ' Tipo_Conta and Ordem are resolved late-bound on each row, and the type is compared
            ' with the stored code of the Boleto account type.
            If Lista_Contas_DataGrid(i).Tipo_Conta = Ex_Enumeradores.Ler_Codigo(Financeiro.Tipos_Conta.Boleto) Then
                Lista_Contas.Add(CInt(Lista_Contas_DataGrid(i).Ordem))
            Else
                IgnoredCount += 1
                Lista_Contas_DataGrid.RemoveAt(i)
            End If

        Next

        Abrir_Boletos(Lista_Contas, OnBoletoSuccess, OnBoletoError, OnBoletoProgress)

    End Sub

    ''' <summary>
    ''' Boletos is used inside its own constructor's success lambda; this works because that lambda
    ''' only runs later, after the variable has been assigned.
    ''' </summary>
    Private Async Sub Abrir_Boletos(ByVal AccountIds As List(Of Integer),
                                    ByVal SuccessCallback As Action(Of Classe_Gera_Boletos),
                                    ByVal ErrorCallback As Action(Of List(Of String)),
                                    ByVal ProgressCallback As Action(Of Integer, Integer, Integer))

        Dim Boletos As New Classe_Gera_Boletos(Sub(Erros As List(Of String)) ErrorCallback(Erros),
                                              Sub() SuccessCallback(Boletos),
                                              Sub(Porcentagem_Concluida As Integer, Posicao_Atual As Integer, Total As Integer) _
                                                  ProgressCallback(Porcentagem_Concluida, Posicao_Atual, Total))

        ' Generation runs on a thread-pool thread so the UI stays responsive and can redraw the
        ' wait indicator while the callbacks queue updates to it.
        Await Task.Run(Sub() Boletos.Gerar_Boletos(AccountIds, Financeiro.Tela_De_Origem.Recebimento_em_Lote_Duplicatas, ""))

    End Sub

#End Region

End Class
