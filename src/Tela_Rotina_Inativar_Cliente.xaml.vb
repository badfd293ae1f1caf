' A WPF screen that loads a customer list through a controller, lets the user drop entries from it
' and then inactivates whatever remains. The controller is created on first use and serves as the
' DataContext, so the bindings and the code-behind share the same list and filters. Buttons and
' shortcut keys open confirmation dialogs that return at once. The real work runs in the
' Dialogo_Concluido handlers, where the answer "Não" stops the action. Inactivation copies the
' list, calls the controller and then shows the copy on a results screen, with a spinner shown
' while the work runs.
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Classes
Imports S9_Funcoes
Imports S9_DirtyChecker.Dirty_Checker
Imports S9_Recursos.Imagens
Imports S9_Utilitarios_Dados

Public Class Tela_Rotina_Inativar_Cliente
    Inherits JaltaRioTela_Acoplavel

#Region "Propriedades"

    ''' <summary>
    ''' The help lookup for F1 and every log entry written through Grava_Log use this value.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs
        Get
            Return 54
        End Get
    End Property

    ''' <summary>
    ''' Backing field for Controlador, which creates the controller the first time it is read.
    ''' </summary>
    Private WithEvents _Controlador As Classe_Inativar_Cli_For

    ''' <summary>
    ''' Setting the DataContext reads Controlador, so the controller exists before any binding or
    ''' handler runs.
    ''' </summary>
    Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        Me.DataContext = Controlador
    End Sub


    Public ReadOnly Property Controlador As Classe_Inativar_Cli_For
        Get
            If _Controlador Is Nothing Then _Controlador = New Classe_Inativar_Cli_For
            Return _Controlador
        End Get
    End Property


#End Region
#Region "Eventos e Metodos"
    Private Sub Filial_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Filial_Busca.Clicou_Lupa
        ' The two branch lookups each fill their own controller detail (Detalhe_Filial_Cliente and
        ' Detalhe_Filial_Compra) from the text typed in their own control.
        Controlador.Detalhe_Filial_Cliente.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Filial_Ultima_Compra_Busca, Nothing, Filial_Busca.Text, , , , , , , , Filial_Busca)
    End Sub
    Private Sub Filial_Ultima_Compra_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Filial_Ultima_Compra_Busca.Clicou_Lupa
        Controlador.Detalhe_Filial_Compra.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Data_Ultima_Compra, Nothing, Filial_Ultima_Compra_Busca.Text, , , , , , , , Filial_Ultima_Compra_Busca)
    End Sub

    Private Sub B_Limpar_Click(sender As Object, e As RoutedEventArgs) Handles B_Limpar.Click
        Limpar()
    End Sub
    Public Sub Limpar()
        Dim Texto_Pergunta As String = "Deseja realmente limpar os filtros da tela?"

        ' The dialog does not block here, and "Não" is its default button. The filters are cleared
        ' only in OnClearConfirmed.
        Dim Dialogo As New Dialogo(Tela_Raiz, Tela_Em_Si, "Limpar", Texto_Pergunta, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Medio, , Filial_Busca)

        AddHandler Dialogo.Dialogo_Concluido, AddressOf OnClearConfirmed
    End Sub

    ''' <summary>
    ''' This is an Async Sub, so a failure from the awaited search must be caught here. Otherwise no
    ''' caller would see it, and the user gets the message in a dialog instead.
    ''' </summary>
    Private Async Sub Buscar()
        Try
            Await Controlador.Busca_Clientes_Inativos()
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,,,,,,, B_Buscar)
        End Try
    End Sub

    Private Sub B_Buscar_Click(sender As Object, e As RoutedEventArgs) Handles B_Buscar.Click
        Buscar()
    End Sub

    Private Sub B_Inativar_Click(sender As Object, e As RoutedEventArgs) Handles B_Inativar.Click
        Inativar_Clientes()
    End Sub

    Public Sub Inativar_Clientes()

        Dim Texto_Pergunta As String = "Deseja realmente inativar os clientes?"

        Dim Dialogo As New Dialogo(Tela_Raiz, Tela_Em_Si, "Inativar", Texto_Pergunta, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Medio, , B_Inativar)

        AddHandler Dialogo.Dialogo_Concluido, AddressOf OnInactivateConfirmed
    End Sub

    Private Sub B_Apagar_Item_Lista_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Item_Lista.Click

        ' With nothing selected, the user gets a notice and no confirmation dialog opens.
        If ListBox_Clientes.SelectedItems.Count = 0 Then

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Remover", "Selecione ao menos um cliente para remover da lista.")

        Else

            Dim Texto_Pergunta As String = "Deseja realmente remover o(s) cliente(s) selecionado(s)?"

            Dim Dialogo As New Dialogo(Tela_Raiz, Tela_Em_Si, "Apagar", Texto_Pergunta, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Medio, , B_Apagar_Item_Lista)

            AddHandler Dialogo.Dialogo_Concluido, AddressOf OnRemoveSelectedConfirmed

        End If
    End Sub

    Private Sub Tela_Analise_Credito_Pendente_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' Every key starts out handled, and Case Else sets it back to False, so only the listed
        ' keys are consumed. F1, F2 and Escape stay handled without setting it again.
        e.Handled=True
        Select Case e.Key

            Case Key.F1
                S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)


            Case Key.F2
                Inativar_Clientes()


            Case Key.Escape
                Cabecalho.Fechar()

            Case Key.F5
                Limpar()
                e.Handled = True


            Case Key.F11
                Buscar()
                e.Handled = True

            Case Else
                e.Handled = False
        End Select

    End Sub
    Dim _focusSet As Boolean
    Private Sub Tela_Analise_Credito_Pendente_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        ' Loaded can fire more than once for the same element in WPF. The flag makes the
        ' first-focus step run only on the first load.
        If _focusSet Then
            Return
        End If

        _focusSet = True

        Filial_Busca.Focus()
    End Sub
    Public Sub Grava_Log(Descricao As String, Tipo As Funcoes_Util_Dados.Tipo_Log, Optional Detalhe As String = "")
        ' The entry goes under the Cadastros module and carries the current branch's Ordem.
        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Cadastros, Tela_Enum, Tipo,,Descricao,,,Detalhe, S9_Ambiente.Ambiente.Filial_Atual.Instancia.Ordem)
    End Sub
#End Region


#Region "Eventos Dialogos"

    Private Sub OnClearConfirmed(Dialogo As Dialogo, e_d As Dialogo_Concluido_EventArgs)
        ' Only the exact text "Não" cancels, and any other selected button goes on to clear the
        ' filters and error messages.
        If Dialogo.Botao_Selecionado = "Não" Then
            Exit Sub
        End If

        Controlador.Inicializar_Limpar_Filtros()

        Funcoes.Limpa_Mensagens_Erro(Me)
    End Sub

    Private Sub OnInactivateConfirmed(Dialogo As Dialogo, e_d As Dialogo_Concluido_EventArgs)
        If Dialogo.Botao_Selecionado = "Não" Then
            Exit Sub
        End If

        ' The spinner is hidden in Finally, so it goes away on success and on error alike, and
        ' focus then returns to B_Inativar.
        Dim Circular As New Espera_Circular
        Modulo_Animacoes.Exibir_Tela(Circular, Tela_Raiz, Tela_Em_Si)

        Try

            ' The customers inactivated, listed once done (the controller empties its list).
            Dim Inativados = If(Controlador.Lista_Clientes, Enumerable.Empty(Of Classe_Inativar_Cli_For_Linhas)()).Select(Function(C) New Classe_Codigo_Ordem With {.Codigo = C.Codigo, .Ordem = C.Ordem, .Nome = C.Nome}).ToList()

            ' The snapshot above is built with ToList before this call, so it keeps the rows even
            ' after the controller changes its list. A list that is Nothing gives an empty
            ' snapshot.
            Controlador.Inativa_Clientes()

            Dim Tela_Inativados As New Tela_Clientes_Inativados(B_Inativar) With {.Lista_Inativados = Inativados}
            ' Lista_Inativados is set in the initializer after construction, so the ItemsSource
            ' binding is refreshed by hand to show the copied rows.
            Tela_Inativados.Lista_Cadastrados.GetBindingExpression(Controls.ItemsControl.ItemsSourceProperty)?.UpdateTarget()
            Modulo_Animacoes.Exibir_Tela(Tela_Inativados, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        Catch ex As Exception

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,,,,,,, B_Inativar)

        Finally

            Modulo_Animacoes.Ocultar_Tela(Circular,,,, Sub() B_Inativar.Focus())

        End Try

    End Sub


    ''' <summary>
    ''' The selected items are first copied into a new collection and then removed from
    ''' Lista_Clientes. This way the removal never enumerates SelectedItems while removing items
    ''' changes it.
    ''' </summary>
    Private Sub OnRemoveSelectedConfirmed(Dialogo As Dialogo, e_d As Dialogo_Concluido_EventArgs)
        If Dialogo.Botao_Selecionado = "Não" Then
            Exit Sub
        End If

        'Passamos por cada Item selecionado, chamamos a função de remover
        JaltaRio_Funcoes.Observable.RemoveRange(Controlador.Lista_Clientes, JaltaRio_Funcoes.Observable.ToObservableCollection(Of Classe_Inativar_Cli_For_Linhas)(ListBox_Clientes.SelectedItems))

    End Sub
#End Region

End Class
