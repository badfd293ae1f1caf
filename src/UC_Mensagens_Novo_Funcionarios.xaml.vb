' Lets the user search employees and employee groups and add them, singly or a whole group at a
' time, as recipients of the message held by the shared message controller. Searches run on a
' background thread, and a circular wait indicator sits in the result grid while each one runs.
' Because a search is skipped while its indicator still has a parent, the indicator doubles as a
' busy flag. Clicks and double-clicks inside the list templates all pass through one handler,
' which chooses the action from the clicked element's type and name.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Funcoes
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Classe_Dados

Public Class UC_Mensagens_Novo_Funcionarios
    ''' <summary>
    ''' The search and lookup objects are created here and serve as the list boxes' data contexts;
    ''' WithEvents lets their events be handled by this control.
    ''' </summary>
    Private WithEvents _Funcionarios_Busca As New Classe_Funcionarios
    Private WithEvents _Funcionarios_Fotos As New Classe_Funcionarios_Fotos
    Private WithEvents _Grupos_Busca As New Classe_Grupos_Funcionarios
    Private WithEvents _Funcionarios_Grupo As New Classe_Funcionarios_Grupos
    ''' <summary>
    ''' Not created here: the constructor receives it, and its Linha.Ordem is the key of the message
    ''' that recipients are attached to.
    ''' </summary>
    Private WithEvents _Controlador_Mensagens As Classe_Mensagens


    Private _Espera_Funcionarios As New Espera_Circular
    Private _Espera_Grupos As New Espera_Circular

    Private _Tela_Pai As Tela_Mensagens_Novo


    ''' <summary>
    ''' The group search starts as soon as the control is built, so the group list fills without
    ''' user action.
    ''' </summary>
    Public Sub New(ByRef Tela_Pai As Tela_Mensagens_Novo, ByRef Mensagens As Classe_Mensagens)
        InitializeComponent()
        Me._Tela_Pai = Tela_Pai
        Me._Controlador_Mensagens = Mensagens
        Pesquisar_Grupos()
        Me.ListBox_Funcionarios.DataContext = Me._Funcionarios_Busca
        Me.ListBox_Grupos.DataContext = Me._Grupos_Busca
    End Sub


    Private Sub Pesquisar_Grupos()
        ' A non-Nothing Parent means the indicator is still on screen from an earlier search, so a
        ' second concurrent search is refused.
        If Me._Espera_Grupos.Parent IsNot Nothing Then Exit Sub
        Me.Grid_Busca_Grupos.Children.Add(Me._Espera_Grupos)
        Busca_Grupos()
    End Sub


    Private Async Sub Busca_Grupos()
        ' The load runs on the thread pool so the UI stays responsive while all groups are read.
        Await Task.Run(Sub() Me._Grupos_Busca.Pesquisar_Todos())
    End Sub


    ''' <summary>
    ''' Taking the indicator out of the grid clears its Parent, which is what allows
    ''' Pesquisar_Grupos to run again.
    ''' </summary>
    Private Sub _Espera_Grupos_Opacidade_CallBack()
        Me.Grid_Busca_Grupos.Children.Remove(Me._Espera_Grupos)
    End Sub


    Private Async Sub Pesquisar_Funcionarios()
        If Me._Espera_Funcionarios.Parent IsNot Nothing Then Exit Sub
        Me.Grid_Busca_Funcionarios.Children.Add(Me._Espera_Funcionarios)
        ' The text is read here on the UI thread, because WPF controls cannot be read from inside
        ' the background task.
        Dim Palavra As String = Me.TextBox_Buscar.Text
        Await Task.Run(Sub()
                           ' This flag is set before the search and the photo lookup run one after
                           ' another, all on the same background thread.
                           Me._Funcionarios_Busca.Nao_Pesquisar_Atual = True
                           Me._Funcionarios_Busca.Pesquisar(Palavra)
                           Me._Funcionarios_Busca.Buscar_Fotos_Pesquisa()
                       End Sub)
        ' Removing the indicator lets the next search through the Parent check.
        Me.Dispatcher.Invoke(Sub() Me.Grid_Busca_Funcionarios.Children.Remove(Me._Espera_Funcionarios))
    End Sub


    Private Sub B_Voltar_Click() Handles B_Voltar.Click
    End Sub


    Private Sub TextBox_Buscar_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles TextBox_Buscar.Clicou_Lupa
        Me.Pesquisar_Funcionarios()
    End Sub


    ''' <summary>
    ''' Enter does the same as the magnifier click; repeated presses during a running search are
    ''' dropped by the indicator check.
    ''' </summary>
    Private Sub TextBox_Buscar_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBox_Buscar.KeyDown
        If e.Key = Key.Return Then
            Me.Pesquisar_Funcionarios()
        End If
    End Sub


    Private Sub Button_Click_Geral(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Defaults to unhandled so that clicks on elements that match none of the names keep
        ' routing.
        e.Handled = False
        Dim Item As Object = Nothing, Adicionar As Boolean, Adicionar_Grupo As Boolean, Remover As Boolean
        Dim Ordem_Funcionario As Integer
        ' The exact-type comparison matches only a plain Grid or Button, not subclasses; the
        ' element's DataContext is the bound list item.
        If e.OriginalSource.GetType Is GetType(Grid) Then
            Dim Elemento As Grid = e.OriginalSource
            Item = Elemento.DataContext
            If Elemento.Name = "Grid_Controle_Remover_Click" Then
                Remover = True
            ElseIf Elemento.Name = "Grid_Controle_Click" Then
                Adicionar = True
            ElseIf Elemento.Name = "Grid_Controle_Adicionar_Click" Then
                Adicionar_Grupo = True
            End If
        End If
        If e.OriginalSource.GetType Is GetType(Button) Then
            Dim Elemento As Button = e.OriginalSource
            Item = Elemento.DataContext
            If Elemento.Name = "Button_Remover_Funcionario" Then
                Remover = True
            ElseIf Elemento.Name = "Button_Adicionar_Funcionario" Then
                Adicionar = True
            ElseIf Elemento.Name = "Button_Adicionar_Grupo" Then
                Adicionar_Grupo = True
            End If
        End If
        If Adicionar_Grupo Then
            Dim Ordem_Atual As Integer = Me._Controlador_Mensagens.Linha.Ordem
            Dim Grupo As Grupos_Funcionarios = Item
            ' The group's Codigo is the key used to load its member list.
            Dim Ordem_Grupo As Integer = Grupo.Codigo
            Me._Funcionarios_Grupo.Pesquisar(Ordem_Grupo)
            Dim Tem As Boolean
            Dim Contador As Integer = 0
            For Each Funcionario_Grupo As Funcionarios_Grupos In Me._Funcionarios_Grupo.Lista
                Ordem_Funcionario = Funcionario_Grupo.Ordem_Funcionario
                If Not Tem Then
                    ' Each member gets its own short-lived context, which is disposed right after
                    ' the single lookup.
                    Dim Classe_Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                    Dim Resultado = (From Funcionario As Funcionarios In Classe_Contexto.Set(Of Funcionarios)()
                                     Where Funcionario.Ordem = Ordem_Funcionario
                                     Select Apelido = Funcionario.Apelido, Cargo = Funcionario.Cargo).FirstOrDefault
                    Classe_Contexto.Dispose()
                    If Resultado Is Nothing Then Continue For
                    Dim Novo As New Mensagens_Funcionarios
                    Novo.Ordem_Funcionario = Ordem_Funcionario
                    Novo.Ordem_Mensagem = Me._Controlador_Mensagens.Linha.Ordem
                    ' FirstOrDefault gives Nothing when no employee has this Ordem, and such a
                    ' member is skipped above.
                    Novo.Apelido = Resultado.Apelido
                    Novo.Cargo = Resultado.Cargo
                    Novo.Foto = 0
                    ' Counts only members whose employee record was found; for example, a group of
                    ' 3 with one missing record gives 2 and the confirmation dialog.
                    Contador += 1
                End If
            Next
            If Contador > 0 Then
                Dim Mensagem_Dialogo As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Confirmação", "Funcionários Adicionados.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, False, "", True, False)
                ' Clearing the DataContext drops the recipient list's current binding.
                Me.ListBox_Para.DataContext = Nothing
            Else
                Dim Mensagem_Dialogo As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Nenhum Funcionário para Adicionar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, False, "", True, False)
            End If
            e.Handled = True
        End If
        If Adicionar Then
            Dim Ordem_Atual As Integer = Me._Controlador_Mensagens.Linha.Ordem
            Dim Funcionario As Funcionarios = Item
            Ordem_Funcionario = Funcionario.Ordem
            Dim Tem As Boolean
            Dim Classe_Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            ' Local holds only the entities already tracked by this context instance; no database
            ' query is made here.
            For Each Linha As Mensagens_Funcionarios In Classe_Contexto.Set(Of Mensagens_Funcionarios)().Local
                ' Resetting to True for each row keeps one row's result from carrying over; the
                ' row matches only when both the message and the employee Ordem are equal. With no
                ' rows, Tem stays False.
                Tem = True
                Tem = Tem And Linha.Ordem_Mensagem = Ordem_Atual
                Tem = Tem And Linha.Ordem_Funcionario = Ordem_Funcionario
                If Tem Then Exit For
            Next
            Classe_Contexto.Dispose()
            If Not Tem Then
                Dim Classe_Contexto2 = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Resultado = (From Funcionario2 As Funcionarios In Classe_Contexto2.Set(Of Funcionarios)()
                                     Where Funcionario2.Ordem = Ordem_Funcionario
                                     Select Apelido = Funcionario2.Apelido, Cargo = Funcionario2.Cargo).FirstOrDefault
                Classe_Contexto2.Dispose()
                Dim Novo As New Mensagens_Funcionarios
                Novo.Ordem_Funcionario = Ordem_Funcionario
                Novo.Ordem_Mensagem = Me._Controlador_Mensagens.Linha.Ordem
                ' Unlike the group path, there is no Nothing check here, so Resultado must exist
                ' for the chosen employee.
                Novo.Apelido = Resultado.Apelido
                Novo.Cargo = Resultado.Cargo
                Novo.Foto = 0
                Me.ListBox_Para.DataContext = Nothing
                Dim Mensagem_Dialogo As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Confirmação", "Funcionário Adicionado.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, False, "", True, False)
            Else
                Dim Mensagem_Dialogo As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Funcionário já Adicionado.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, False, "", True, False)
            End If
            e.Handled = True
        End If
        If Remover Then
            ' The item comes from the recipient list template, so it is a Mensagens_Funcionarios
            ' rather than a Funcionarios.
            Dim Funcionario_Remover As Mensagens_Funcionarios = Item
            Dim Mensagem_Dialogo As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Funcionário Removido.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, False, "", True, False)
            Me.ListBox_Para.DataContext = Nothing
            e.Handled = True
        End If
    End Sub


    ''' <summary>
    ''' MouseButtonEventArgs is a RoutedEventArgs, so a double-click reuses the click dispatch, and
    ''' it is then always marked handled.
    ''' </summary>
    Private Sub Geral_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        Button_Click_Geral(sender, e)
        e.Handled = True
    End Sub


    Private Sub ListBox_Grupos_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ListBox_Grupos.SelectionChanged
    End Sub


    Private Sub UC_Mensagens_Novo_Funcionarios_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' Only Escape is consumed, which routes it to the back action; every other key is set back
        ' to unhandled so it keeps routing.
        e.Handled = True
        Select Case e.Key
            Case Key.Escape
                Me.B_Voltar_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub
End Class
