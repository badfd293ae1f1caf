' A dockable WPF screen that reconciles a bank statement text file with the bank entries already
' recorded for a chosen account. Picking a .txt file makes Classe_Nexxera parse it into
' Lancamentos. Confirmar then loads the recorded entries for the chosen date and account on a
' background task and merges them with the file lines into Lancamentos_Tela, which the grid shows.
' A selected grid row can be saved as a new bank entry after its description is edited. The
' control is its own DataContext, so bindings depend on PropertyChanged being raised by the
' setters or, after background work, on the dispatcher.
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports S9_Recursos
Imports System.ComponentModel
Imports System.Windows

Partial Public Class Tela_Financeiro_Conciliacao_Bancaria
    Inherits JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Lines parsed from the chosen statement file. The whole collection is replaced on each file
    ''' pick, and B_Confirmar_Click reads it as the merge input.
    ''' </summary>
    Private _Lancamentos As New ObjectModel.ObservableCollection(Of Nexx_Lanc_Bancario)
    ''' <summary>
    ''' Merged rows shown in the grid. B_Confirmar_Click writes this field directly from a worker
    ''' thread, so the UI learns of the change only through the PropertyChanged that is raised
    ''' afterwards on the dispatcher.
    ''' </summary>
    Private _Lancamentos_Tela As New ObjectModel.ObservableCollection(Of Nexx_Lanca_Bancario_Tela)

    Public Property Lancamentos_Tela As ObjectModel.ObservableCollection(Of Nexx_Lanca_Bancario_Tela)
        Set(value As ObjectModel.ObservableCollection(Of Nexx_Lanca_Bancario_Tela))
            _Lancamentos_Tela = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Lancamentos_Tela"))
        End Set
        Get
            Return _Lancamentos_Tela
        End Get
    End Property
    Public Property Lancamentos As ObjectModel.ObservableCollection(Of Nexx_Lanc_Bancario)
        Set(value As ObjectModel.ObservableCollection(Of Nexx_Lanc_Bancario))
            _Lancamentos = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Lancamentos"))
        End Set
        Get
            Return _Lancamentos
        End Get
    End Property
    Private Classe_Nex As New Classe_Nexxera

    ''' <summary>
    ''' Account lookup over Contas_Bancarias, built in the constructor. Its Valor_Salvar supplies
    ''' the account both for loading the recorded entries and for saving a new one.
    ''' </summary>
    Private WithEvents _Detalhe_Conta As Detalhes_Sub_Tabela(Of S9_Classe_Dados.Contas_Bancarias)

    Public ReadOnly Property Detalhe_Conta As Detalhes_Sub_Tabela(Of S9_Classe_Dados.Contas_Bancarias)
        Get
            Return _Detalhe_Conta
        End Get
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private Sub CC_Menu_Opcoes_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        Dim Menu_Clicou As String

        Menu_Clicou = S9_Funcoes.Funcoes.Menus.Retorna_Menu_Clicado(e.OriginalSource)

        ' Only the configuration menu item is handled, and it opens the settings screen modally.
        If Menu_Clicou = "MENU_CONFIGURAR_TELA" Then
            Dim Tela = New S9_Telas.Tela_Configurar_Conciliacao_Bancaria

            Call S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si, True, 300)

        End If

    End Sub

    Private Sub B_Buscar_Arquivo_Click(sender As Object, e As RoutedEventArgs)
        Dim Ofd = New System.Windows.Forms.OpenFileDialog
        Ofd.Filter = "Arquivo de texto (*.txt)| *.TXT"
        Ofd.Multiselect = False

        With Ofd
            ' A cancel or an empty file name leaves the Lancamentos already loaded untouched.
            If .ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub
            If .FileName = "" Then Exit Sub

            Retorno_Busca_Banco.Text = .FileName

            If Retorno_Busca_Banco.Text = "" Then
                Exit Sub
            End If

            Try
                ' The setter raises PropertyChanged. If reading fails, the previous Lancamentos
                ' are cleared and the error message is shown.
                Lancamentos = Classe_Nex.Le_Arquivo_Extrato_Bancario(Retorno_Busca_Banco.Text)
            Catch ex As Exception
                Lancamentos = New ObjectModel.ObservableCollection(Of Nexx_Lanc_Bancario)
                S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message)
            End Try
        End With

    End Sub


    Public Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()
        ' Created after InitializeComponent, using the "Codigo", "Nome" and "Ordem" columns of the
        ' current Conexao_Shop9 connection.
        _Detalhe_Conta = New Detalhes_Sub_Tabela(Of Contas_Bancarias)(S9_Ambiente.Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

        ' Mostra o próprio objeto para a Tela poder analisar
        Me.DataContext = Me

    End Sub

    Private Sub Busca_Conta_Banco_Clicou_Lupa(ByVal sender As System.Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Conta_Banco.Clicou_Lupa
        ' The text already typed in Busca_Conta_Banco is passed as the starting search, and
        ' Busca_Conta_Banco is also passed to the lookup.
        Detalhe_Conta.Selecionar(Tela_Raiz, Tela_Em_Si, "Contas Bancárias - Busca", DatePicker_Data_Extrato, , Busca_Conta_Banco.Text, , , , , , , , Busca_Conta_Banco)

    End Sub

    Private Sub B_Confirmar_Click(sender As Object, e As RoutedEventArgs) Handles B_Confirmar.Click

        ' The date is checked first, then that a file with lines is loaded. The account is not
        ' checked here, so Valor_Salvar is used as it stands.
        If Not IsDate(DatePicker_Data_Extrato.Data_Selecionada) Then
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione uma data válida.", , , , , , , DatePicker_Data_Extrato)
            Exit Sub
        End If
        If _Lancamentos.Count = 0 Then
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Escolha um arquivo com registros antes.")
            Exit Sub
        End If

        Dim Espera = New Espera_Circular

        Call S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Espera, Tela_Raiz, Tela_Em_Si, True, 300)

        ' Read on the UI thread before Task.Run, so the worker never touches the picker.
        Dim DatUltima As Date? = DatePicker_Data_Extrato.Data_Selecionada

        Task.Run(Sub()
                     Try
                         ' Step one loads the recorded entries. Step two merges them with the file
                         ' lines. If either step throws, the spinner is hidden and the message
                         ' shown, and Exit Sub leaves only this lambda, so the success
                         ' notification below never runs.
                         _Lancamentos_Tela = Classe_Nex.Le_Lancamentos_Bancarios(DatUltima, _Detalhe_Conta.Valor_Salvar)

                         _Lancamentos_Tela = Classe_Nex.Junta_Lancamentos_Bancarios(_Lancamentos_Tela, _Lancamentos)
                     Catch ex As Exception
                         Dispatcher.BeginInvoke(Sub()
                                                    Call S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Espera, 300)
                                                    S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message)
                                                End Sub)
                         Exit Sub
                     End Try

                     ' Raising the notification and hiding the spinner must be marshalled to the
                     ' UI thread, because this code runs on a thread-pool thread.
                     Dispatcher.BeginInvoke(Sub()
                                                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Lancamentos_Tela"))
                                                Call S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Espera, 300)
                                            End Sub)
                 End Sub)

    End Sub

    Private Sub Lanca_Deposito_Conta_Click(sender As Object, e As RoutedEventArgs)
        Dim Linha_Lancada As New Nexx_Lanca_Bancario_Tela
        ' The new instance made on the line above is replaced at once by the grid's current
        ' selection.
        Linha_Lancada = Data_Grid_Extrato_Bancario.SelectedItem


        Dim Tela_Descricao As New TransactionDescriptionControl

        With Tela_Descricao
            .Text_Descricao.Text = Linha_Lancada.Descricao

            Call S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela_Descricao, Tela_Raiz, Tela_Em_Si, , 300)
        End With


        ' The lambda captures Linha_Lancada, so the row that gets saved is the one selected when
        ' the dialog opened, even if the selection changes later. On OK the dialog is hidden
        ' first, then the entry is saved with the edited text.
        AddHandler Tela_Descricao.Clicou_OK,
            Sub()
                Call S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Tela_Descricao, 300)
                Call Grava_Lancamento_Bancario(Linha_Lancada, Tela_Descricao.Text_Descricao.Text)

            End Sub

    End Sub


    ''' <summary>
    ''' Builds a new bank entry with origin Nexxera. The consolidated flag, document number and
    ''' value come from the row, all three dates come from the user's selected system date, the
    ''' account comes from Detalhe_Conta, and the branch and user come from the current environment.
    ''' </summary>
    Private Sub Grava_Lancamento_Bancario(Linha As Nexx_Lanca_Bancario_Tela, Descricao As String)

        Dim Classe As New Classe_Financeiro_Lancamentos_Bancarios_V2(Tela_De_Origem.Nexxera)

        Classe.Nova_Linha()

        ' The action is set to Sem_Sinal, and Valor_Lancamento is copied from the row as it
        ' stands.
        Classe.Acao = Credito_Debito.Sem_Sinal

        Classe.Linha.Consolidado = Linha.Consolidado

        Classe.Linha.Data_Alteracao = Ambiente.Sistema.Instancia.Data_Selecionada_Usuario

        Classe.Linha.Data_Emissao = Ambiente.Sistema.Instancia.Data_Selecionada_Usuario

        Classe.Linha.Data_Gravacao = Ambiente.Sistema.Instancia.Data_Selecionada_Usuario

        Classe.Linha.Descricao = Descricao

        Classe.Linha.Gera_Conta_Nao_Identificada = False

        Classe.Linha.Numero_Documento = Linha.Numero_Documento

        Classe.Linha.Ordem_Conta_Bancaria = Detalhe_Conta.Valor_Salvar

        Classe.Linha.Ordem_Filial_Fluxo = Ambiente.Filial_Atual.Instancia.Ordem

        Classe.Linha.Ordem_Usuario_Gravacao = Ambiente.Usuario_Atual.Instancia.Ordem

        Classe.Linha.Valor_Lancamento = Linha.Valor_Lancamento

        Try
            Call Classe.Gravar_Linha_Como_Nova()
        Catch ex As Exception
            ' On failure the screen's error messages are cleared before the dialog is shown, and
            ' the row's Lancado flag is left unchanged.
            Funcoes.Limpa_Mensagens_Erro(Me)

            Call S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Conta não gravada", ex.Message)

            Exit Sub
        End Try

        ' Reached only after Gravar_Linha_Como_Nova succeeds, so Lancado marks just the rows that
        ' were actually saved.
        Linha.Lancado = True
    End Sub

End Class
