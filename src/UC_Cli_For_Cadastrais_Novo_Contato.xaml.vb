' A WPF control for creating or editing one contact/e-mail of a customer/supplier. It binds to
' itself as DataContext and edits the contact row held in Controlador_Contatos.Linha. A
' DirtyChecker watches Tela_Raiz and enables B_Gravar only while fields differ from the last
' baseline. Back and New both ask it before discarding edits. Saving checks permission and offline
' mode, writes the row, syncs the in-memory contact list, logs the action and restarts tracking.
' Closing can re-query the contacts and then raises Fechou_Tela.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes.Objetos
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes.Funcoes.Funcoes_Array
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados
Imports S9_Ambiente.Ambiente
Imports S9_Funcoes
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Funcoes.Animacoes
Imports S9_DirtyChecker


Partial Public Class NewContactControl
    Implements INotifyPropertyChanged

#Region "VARIÁVEIS"

    ''' <summary>
    ''' Start is called on Loaded, after a successful save and after New, and each call resets the
    ''' clean baseline that DirtyChanged compares against.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker

    Private _Controlador_Cli_For As Classe_Cli_For

    ''' <summary>The customer/supplier controller whose contacts (Controlador_Contatos) the fields edit.</summary>
    Public ReadOnly Property Controlador_Cli_For As Classe_Cli_For
        Get
            Return _Controlador_Cli_For
        End Get
    End Property

    ''' <summary>
    ''' Wait overlay shown in Tela_Raiz only while a save runs; every save path removes it again.
    ''' </summary>
    Private _Tela_Espera As Espera_Circular
    Private WithEvents _Dlg_Erro As Dialogo
    ''' <summary>
    ''' Element to focus when the error dialog closes; it is set only for errors on the Nome or
    ''' Email fields.
    ''' </summary>
    Private _Objeto_Foco As Object

    ''' <summary>
    ''' When True, closing the control re-queries the customer's contacts so the caller's list
    ''' reflects the changes.
    ''' </summary>
    Private _Buscar_Ao_Sair As Boolean
    ''' <summary>
    ''' Chooses whether New takes the parent Ordem from Linha_Pesquisa or from Linha.
    ''' </summary>
    Private _Usa_Linha_Pesquisa As Boolean
    Private _Tela_Pai As Tela_Cli_For

#End Region

#Region " CONSTRUTORES "

    Public ReadOnly Property Tela_Enum As Tela_Origem_Logs
        Get
            Return Tela_Origem_Logs.Cli_For
        End Get
    End Property

    Public ReadOnly Property Titulo_Tela As String
        Get
            If _Controlador_Cli_For Is Nothing Then
                Return "Novo Contato / E-mail"
            Else
                ' An Ordem of 0 or less marks a row that is not yet saved. For example, Ordem 0
                ' gives "Novo", and after saving as Ordem 15 the title becomes "Editar".
                If _Controlador_Cli_For.Controlador_Contatos.Linha.Ordem <= 0 Then
                    Return "Novo Contato / E-mail"
                Else
                    Return "Editar Contato / E-mail"
                End If
            End If
        End Get
    End Property

    Public Event Fechou_Tela()

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub New(Controlador As Classe_Cli_For, Optional ByVal Buscar_Ao_Sair As Boolean = True, Optional ByVal Usa_Linha_Pesquisa As Boolean = False, Optional ByVal Tela_Pai As Tela_Cli_For = Nothing)

        _Buscar_Ao_Sair = Buscar_Ao_Sair
        _Usa_Linha_Pesquisa = Usa_Linha_Pesquisa

        InitializeComponent()


        ' A parent screen, when given, overrides the Controlador argument, so both screens share
        ' the same controller.
        _Tela_Pai = Tela_Pai
        If Not Tela_Pai Is Nothing Then
            _Controlador_Cli_For = Tela_Pai.Controlador_Cli_For
        Else
            _Controlador_Cli_For = Controlador
        End If
        Me.DataContext = Me

        ' Titulo_Tela depends on the controller, so it is announced once the controller is
        ' assigned.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Titulo_Tela"))

        ' The day list runs 1 to 31 with an empty entry last; picking the empty entry leaves
        ' Dia_Aniv unchanged (see Combo_Dia_SelectionChanged).
        For I As Integer = 1 To 31
            Combo_Dia.Items.Add(I)
        Next
        Combo_Dia.Items.Add("")

        ' Years are listed newest first, from the current year down to 1900, followed by an empty
        ' entry.
        For I = Now.Year To 1900 Step -1
            Combo_Ano.Items.Add(I)
        Next
        Combo_Ano.Items.Add("")

        ' Created after InitializeComponent because Tela_Raiz must already exist to serve as the
        ' watched container.
        _DChecker = New DirtyChecker
        _DChecker.Container = Tela_Raiz

    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' If the user declines to discard unsaved edits, the control stays open.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar) Then
            Exit Sub
        End If

        ' Work that must follow the hide runs in the callback: pause the parent's checker, reload
        ' contacts for the current customer's Ordem, return focus to the parent's add-contact
        ' button, then notify listeners.
        Ocultar_Tela(Me, , , , Sub()
                                   If _Buscar_Ao_Sair Then
                                       If Not _Tela_Pai Is Nothing Then
                                           _Tela_Pai.DChecker.Pausado = True
                                       End If
                                       _Controlador_Cli_For.Controlador_Contatos.Pesquisar(_Controlador_Cli_For.Linha.Ordem, False)
                                   End If

                                   If Not _Tela_Pai Is Nothing Then
                                       _Tela_Pai.UC_Cadastrais.B_Adicionar_Contato.Focus()
                                   End If

                                   RaiseEvent Fechou_Tela()
                               End Sub)
    End Sub

#End Region

    Private Sub _DChecker_DirtyChanged(sender As Object, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub Cli_For_Cadastrais_Novo_Contato_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.Key = Key.F2 Then
            e.Handled = True
            ' Save runs only while there are unsaved edits. Focusing the button first moves focus
            ' off the field being edited, so a binding that updates on lost focus commits its
            ' value before Gravar.
            If B_Gravar.IsEnabled Then
                B_Gravar.Focus()
                B_Gravar.Gravar()
            End If
        End If

        If e.Key = Key.Escape Then
            e.Handled = True
            If B_Voltar.IsEnabled Then
                B_Voltar_Click()
            End If
        ElseIf e.Key = Key.F5 Then
            e.Handled = True
            If B_Novo.IsEnabled Then
                B_Novo_Click()
            End If
        End If

    End Sub

    Private Sub UC_Cli_For_Cadastrais_Novo_Contato_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        _DChecker.Start()
    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        ' The permission checked is Insert for a row with Ordem 0 and Update otherwise; a refusal
        ' marks the save as failed.
        If Not S9_Funcoes.Seguranca.Classe_Segurancas.Consultar_Seguranca(Usuario_Atual.Instancia.Ordem, "Cli_For", If(_Controlador_Cli_For.Controlador_Contatos.Linha.Ordem = 0, S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Inserir, S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Atualizar), B_Gravar) Then
            e.Ocorreu_Erro = True
            Exit Sub
        End If

        ' On the offline base, saving is blocked unless the customer row has offline changes
        ' (Alteracoes_Off_Line not 0).
        If Banco_Dados.Base_OffLine AndAlso _Controlador_Cli_For.Linha.Alteracoes_Off_Line = 0 Then
            Dialogo.Exibir(If(_Tela_Pai Is Nothing, Tela_Raiz, _Tela_Pai.Tela_Raiz), Tela_Em_Si, "Atenção", "Apenas novos cadastros de Clientes/Fornecedores serão exportados para a base online.", , , , , , , B_Novo)
            e.Ocorreu_Erro = True
            Exit Sub
        End If

        _Tela_Espera = New Espera_Circular
        Tela_Raiz.Children.Add(_Tela_Espera)

        Try
            ' Captured before Gravar_Linha, because the code below reads Linha.Ordem after the
            ' save to locate the stored contact.
            Dim Eh_Novo As Boolean = _Controlador_Cli_For.Controlador_Contatos.Linha.Ordem = 0

            _Controlador_Cli_For.Controlador_Contatos.Gravar_Linha()

            If Eh_Novo Then
                ' A new contact is fetched from the context by its saved Ordem and appended to
                ' Lista, so the list shows it without a fresh query.
                Dim Novo_Contato As Cli_For_Contatos = (From Contato In _Controlador_Cli_For.Controlador_Contatos.Contexto_Lista.Set(Of Cli_For_Contatos)() Where Contato.Ordem = _Controlador_Cli_For.Controlador_Contatos.Linha.Ordem).FirstOrDefault
                _Controlador_Cli_For.Controlador_Contatos.Lista.Add(Novo_Contato)
            Else
                Dim Contato As Cli_For_Contatos = (From Item As Cli_For_Contatos In _Controlador_Cli_For.Controlador_Contatos.Lista Where Item.Ordem = _Controlador_Cli_For.Controlador_Contatos.Linha.Ordem).FirstOrDefault
                ' For an edit, Linha's values are copied into the matching list item; if no item
                ' matches, the list is left as it is.
                If Not Contato Is Nothing Then
                    Transfere_Dados(_Controlador_Cli_For.Controlador_Contatos.Linha, Contato)
                End If
            End If

            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Titulo_Tela"))

            Dim _Log As String = "Ordem: " & _Controlador_Cli_For.Controlador_Contatos.Linha.Ordem & ", Nome: " & _Controlador_Cli_For.Controlador_Contatos.Linha.Nome
            If Eh_Novo Then
                Grava_Log("Gravou um contato. " & _Log, Tipo_Log.Gravar)
            Else
                Grava_Log("Alterou um contato. " & _Log, Tipo_Log.Alterar)
            End If

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Required-field failure: the overlay is removed and a dialog shows the message. Only
            ' a Nome failure re-enables saving and marks that field for focus and error display.
            e.Ocorreu_Erro = True
            Tela_Raiz.Children.Remove(_Tela_Espera)
            _Tela_Espera = Nothing

            _Dlg_Erro = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , , , , , , , , True)

            If ex.Nome_Campo = "Nome" Then
                B_Gravar.IsEnabled = True
                _Objeto_Foco = Nome
                Nome.Mensagem_Erro = ex.Message
            End If
            Exit Sub

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            ' Invalid-field failure, handled the same way; only an "E-mail" failure targets the
            ' Email field.
            e.Ocorreu_Erro = True
            Tela_Raiz.Children.Remove(_Tela_Espera)
            _Tela_Espera = Nothing

            _Dlg_Erro = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , , , , , , , , True)

            If ex.Nome_Campo = "E-mail" Then
                B_Gravar.IsEnabled = True
                _Objeto_Foco = Email
                Email.Mensagem_Erro = ex.Message
            End If
            Exit Sub

        End Try

        Tela_Raiz.Children.Remove(_Tela_Espera)
        _Tela_Espera = Nothing

        ' Restarting makes the saved values the new clean state.
        _DChecker.Start()

    End Sub

    Private Sub B_Novo_Click() Handles B_Novo.Click
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar) Then
            Exit Sub
        End If

        ' Clears the "saved" indicator left by the previous save.
        B_Gravar.Ocultar_Gravado()

        If _Usa_Linha_Pesquisa Then
            _Controlador_Cli_For.Controlador_Contatos.Nova_Linha(_Controlador_Cli_For.Linha_Pesquisa.Ordem)
        Else
            _Controlador_Cli_For.Controlador_Contatos.Nova_Linha(_Controlador_Cli_For.Linha.Ordem)
        End If

        ' Clears error marks left by an earlier failed save.
        Funcoes.Limpa_Mensagens_Erro(Me)

        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Titulo_Tela"))

        _DChecker.Start()

        Nome.Focus()
    End Sub

    Private Sub _Dlg_Erro_Dialogo_Concluido(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs) Handles _Dlg_Erro.Dialogo_Concluido
        If Not _Objeto_Foco Is Nothing Then
            CType(_Objeto_Foco, UIElement).Focus()
        End If
    End Sub

    Private Sub Combo_Dia_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Combo_Dia.SelectionChanged

        ' Ignores selection changes that only remove an item.
        If e.AddedItems.Count <= 0 Then Exit Sub

        Dim Texto As String = Combo_Dia.SelectedItem

        ' The empty entry is skipped, so choosing it keeps the previous value. Any other entry,
        ' e.g. 15, is converted with CShort into the row.
        If Texto = String.Empty Then Exit Sub

        _Controlador_Cli_For.Controlador_Contatos.Linha.Dia_Aniv = CShort(Texto)

    End Sub

    Private Sub Combo_Ano_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Combo_Ano.SelectionChanged

        If e.AddedItems.Count <= 0 Then Exit Sub

        Dim Texto As String = Combo_Ano.SelectedItem

        ' Same rule as the day list: the empty entry keeps the current Ano_Aniv.
        If Texto = String.Empty Then Exit Sub

        _Controlador_Cli_For.Controlador_Contatos.Linha.Ano_Aniv = CShort(Texto)

    End Sub

    Public Sub Grava_Log(Descricao As String, Tipo As Tipo_Log)
        ' The log entry is tied to the owning customer's Ordem and Nome and to the current branch,
        ' not to the contact; the contact's details travel in Descricao.
        Gravar_Log(Modulo_Log.Outros, Tela_Enum, Tipo,, Descricao, _Controlador_Cli_For.Linha.Ordem, , _Controlador_Cli_For.Linha.Nome, Filial_Atual.Instancia.Ordem)
    End Sub

End Class
