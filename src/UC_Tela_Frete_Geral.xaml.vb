' A WPF user control for the general tab of a freight editor. It checks the code and name fields
' when they lose focus and manages a list of own-transport entries through add, edit and delete
' buttons. Every handler reaches the parent screen and its controller through Tela_Pai, so that
' property must be set before the control is used. A typed or generated code is handed to
' Tela_Pai.Editar to load the record. Adding or editing entries needs a saved freight, and
' deletion asks for confirmation before it changes the controller's list.
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Ambiente
Imports JaltaRioControls
Imports S9_Funcoes
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

Public Class UC_Tela_Frete_Geral

    Public Property Tela_Pai As UC_Tela_Frete

    ''' <summary>
    ''' Gives Nothing while Tela_Pai is unset, and the handlers below dereference the result without
    ''' a check.
    ''' </summary>
    Private ReadOnly Property Controlador As Classe_Frete_Transporte_Proprio
        Get
            If Tela_Pai Is Nothing Then Return Nothing
            Return Tela_Pai.Controlador
        End Get
    End Property

    '=================================================================================================== 

#Region " Code Snippet - Eventos Visuais - Clique do Mouse "

    Private Sub ListBox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ListBox_Frete_Proprio_Frete.SelectionChanged
        ' Only the number of selected rows is stored in the controller. For example, selecting
        ' three rows sets Itens_Selecionados to 3.
        Controlador.Itens_Selecionados = ListBox_Frete_Proprio_Frete.SelectedItems.Count

    End Sub

#End Region

#Region " Code Snippet - Eventos Visuais - Troca do Foco "

    ''' <summary>
    ''' Loads the typed code into the parent editor when the field is left, unless the field is
    ''' disabled, the text is not numeric, or the value is below 1.
    ''' </summary>
    Private Sub Codigo_LostFocus() Handles Codigo.LostFocus

        If Not Codigo.IsEnabled Then Exit Sub

        If Not IsNumeric(Codigo.Text) Then
            Exit Sub
        End If

        ' Val("0") gives 0 here, so zero and negative codes never trigger a load.
        If Val(Codigo.Text) < 1 Then Exit Sub

        ' LostFocus runs before the button receiving focus handles its click, so the focused
        ' button shows which action the user started.
        If TypeOf (System.Windows.Input.Keyboard.FocusedElement) Is Button Then
            Dim NomeBotao As String = DirectCast(System.Windows.Input.Keyboard.FocusedElement, Button).Name
            Select Case NomeBotao
                Case Tela_Pai.B_Novo.Name
                    ' Moving to the New button skips the load so the new record is not replaced by
                    ' the typed code.
                    Exit Sub
                Case Tela_Pai.B_Gravar.Name
                    ' When Save is pressed, the record is reloaded only if Busca_Codigo_Repetido
                    ' returns True. Otherwise the save goes ahead with the data already on screen.
                    If Not Controlador.Busca_Codigo_Repetido(Codigo.Text) Then Exit Sub
            End Select
        End If

        Tela_Pai.Editar(Codigo.Text, True, Codigo.Text, False)

    End Sub

    Private Sub Nome_LostFocus(sender As Object, e As RoutedEventArgs) Handles Nome.LostFocus

        ' Blank names clear nothing and raise no warning, so an old warning stays visible.
        If String.IsNullOrWhiteSpace(Nome.Text) Then Exit Sub

        ' Pushes the text into the bound source first, so the controller's duplicate search sees
        ' the current value and not the last committed one.
        Nome.GetBindingExpression(System.Windows.Controls.TextBox.TextProperty).UpdateSource()
        Dim Codigo_Repetido As Integer = Controlador.Busca_Nome_Repetido(Nome.Text)

        ' A positive result is the code that already uses the name. For example, 7 yields "...
        ' pelo código 7.", and 0 clears the warning.
        If Codigo_Repetido > 0 Then
            Nome.Mensagem_Atencao = "O nome digitado já está em uso pelo código " & Codigo_Repetido & "."
        Else
            Nome.Mensagem_Atencao = ""
        End If

    End Sub

#End Region

#Region " Code Snippet - Eventos Visuais - Casos de Código "

    Private Sub Codigo_PreviewMouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Codigo.PreviewMouseLeftButtonDown

        If Not TypeOf e.OriginalSource Is UIElement Then Exit Sub

        Dim Elemento As UIElement = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Button)(e.OriginalSource, Nothing)
        If Elemento IsNot Nothing AndAlso Not TypeOf Elemento Is Button Then Exit Sub

    End Sub

#End Region

    '===================================================================================================

#Region " Construtores "

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Acts only while the code field is empty, so a code the user typed is never overwritten by
    ''' the next free one.
    ''' </summary>
    Public Sub Codigo_Clicou_Proximo_Codigo() Handles Codigo.Clicou_Proximo_Codigo

        If Codigo.Text <> "" Then Exit Sub

        ' Asks the controller for the next code of the Proprio transport type, then loads that
        ' code and moves the cursor to the name.
        Controlador.Proximo_Codigo(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipo_Transporte.Proprio))
        Tela_Pai.Editar(Codigo.Text, True, Codigo.Text, False)
        Nome.Focus()

    End Sub

#End Region

#Region " Frete Próprio "

    Private Sub B_Adicionar_Frete_Proprio_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Frete_Proprio.Click

        ' An Ordem of 0 means the freight has not been saved yet, so the user is told to save it
        ' first.
        If Controlador.Linha.Ordem = 0 Then
            Dim Dialogo_Nova_Tela As New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Atenção", "É preciso gravar o Frete antes de adicionar fretes próprios.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Adicionar_Frete_Proprio, False, "", True, False)
            Exit Sub
        End If

        ' Passes 0 where the edit handler passes the selected entry's Ordem.
        Dim Tela As New UC_Tela_Transporte_Proprio(Tela_Pai, 0)
        ' Returns focus to the add button once the child screen is unloaded.
        AddHandler Tela.Unloaded, Sub() B_Adicionar_Frete_Proprio.Focus()
        Modulo_Animacoes.Exibir_Tela(Tela, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, True, 300, 0, True, Sub() Tela.Nome.Focus(), Nothing, True, Nothing)


    End Sub

    Private Sub ListBox_Frete_Proprio_Frete_Mouse_Double_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles ListBox_Frete_Proprio_Frete.MouseDoubleClick
        ' Double-clicking with no selection does nothing, instead of showing the edit handler's
        ' "select a vehicle" dialog.
        If ListBox_Frete_Proprio_Frete.SelectedItems.Count = 0 Then Exit Sub
        B_Editar_Frete_Proprio_Click(sender, e)
    End Sub

    Private Sub B_Editar_Frete_Proprio_Click(sender As Object, e As RoutedEventArgs) Handles B_Editar_Frete_Proprio.Click

        If ListBox_Frete_Proprio_Frete.SelectedItems.Count = 0 Then
            Dim Dialogo_Nova_Tela As New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Atenção", "Selecione um veículo para editar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Editar_Frete_Proprio, False, "", True, False)
            Exit Sub
        End If

        If Controlador.Linha.Ordem = 0 Then
            Dim Dialogo_Nova_Tela As New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Atenção", "É preciso gravar o Frete antes de editar fretes próprios.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Editar_Frete_Proprio, False, "", True, False)
            Exit Sub
        End If

        ' SelectedItem is a single entry, so with several rows selected only one of them is
        ' opened.
        Dim Transporte As View_Transporte_Proprio = ListBox_Frete_Proprio_Frete.SelectedItem
        Dim Tela As New UC_Tela_Transporte_Proprio(Tela_Pai, Transporte.Ordem)
        Modulo_Animacoes.Exibir_Tela(Tela, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, True, 300, 0, True, Sub() Tela.B_Voltar.Focus(), Nothing, True, Nothing)

    End Sub

    Private Sub B_Apagar_Frete_Proprio_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Frete_Proprio.Click

        If ListBox_Frete_Proprio_Frete.SelectedItems.Count = 0 Then
            Dim Dialogo_Nova_Tela As New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Atenção", "Selecione ao menos um veículo para remover.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Apagar_Frete_Proprio, False, "", True, False)
            Exit Sub
        End If

        ' Copies the selection into a list that the confirmation callback captures and uses after
        ' the dialog closes.
        Dim Lista_Controles As New List(Of View_Transporte_Proprio)
        For Each Controle In ListBox_Frete_Proprio_Frete.SelectedItems
            Dim Transporte As View_Transporte_Proprio = Controle
            Lista_Controles.Add(Transporte)
        Next

        Dim Textos As String = "Deseja realmente remover do banco de dados o(s) veículo(s) selecionado(s)?"
        Dim Dialogo_Atencao As New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Atenção", Textos, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Apagar_Frete_Proprio, False, "", True, False)
        AddHandler Dialogo_Atencao.Dialogo_Concluido, Sub(d, args)

                                                          ' Choosing "Não" leaves the list unchanged.
                                                          If d.Botao_Selecionado = "Não" Then Exit Sub
                                                          Tela_Pai.Espera_Circular = New S9_Funcoes.Espera_Circular
                                                          Modulo_Animacoes.Exibir_Tela(Tela_Pai.Espera_Circular, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

                                                          ' Read from the list's first entry before anything
                                                          ' is removed. It decides whether the change is
                                                          ' written to the database.
                                                          Dim Em_Uso As Boolean = DirectCast(Controlador.Controlador_Transportes.Lista(0), View_Transporte_Proprio).Ordem_Frete > 0
                                                          ' Walks the list backwards so that RemoveAt does not
                                                          ' shift the indexes still to be visited.
                                                          For w As Integer = Controlador.Controlador_Transportes.Lista.Count - 1 To 0 Step -1
                                                              If Lista_Controles.Contains(Controlador.Controlador_Transportes.Lista(w)) Then
                                                                  Controlador.Controlador_Transportes.Lista.RemoveAt(w)
                                                              End If
                                                          Next

                                                          Try
                                                              ' When Em_Uso is False, the removal only affects the
                                                              ' in-memory list and nothing is saved.
                                                              If Em_Uso Then
                                                                  Controlador.Controlador_Transportes.Gravar_Lista_Sync()
                                                              End If

                                                          Catch ex As Exception
                                                              Modulo_Animacoes.Ocultar_Tela(Tela_Pai.Espera_Circular, 200, 0, True, Nothing, False, Nothing)
                                                              ' The exception text is shown to the user in a
                                                              ' dialog anchored to the delete button.
                                                              Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Apagar_Frete_Proprio, Nothing, "", System.Windows.TextAlignment.Center, False, True, False)

                                                          Finally
                                                              ' Runs on both success and failure, so the waiting
                                                              ' spinner is always hidden at the end.
                                                              Modulo_Animacoes.Ocultar_Tela(Tela_Pai.Espera_Circular, 200, 0, True, Nothing, False, Nothing)

                                                          End Try

                                                      End Sub
    End Sub

#End Region


End Class
