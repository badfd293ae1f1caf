' Shows the financial notice panel for cards not received, bound to a controller taken from the
' parent screen chain. Configurar must run first, because it sets the parent that the lazy
' Controlador property reads before setting it as the DataContext. A refresh request only moves
' keyboard focus on the dispatcher and then tells the parent that one search has finished.
' Changing the sort on the Cliente column swaps its cell template, and F1 opens the help for this
' screen.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports S9_Funcoes.Excecoes
Imports S9_Ambiente

Public Class UC_Cartoes_Nao_Recebidos
    Public Property Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.Aviso_Cartoes_Nao_Recebidos
    Public Property Tela_Pai As UC_Telas_Financeiro
    ''' <summary>
    ''' Resolved on first read from the grandparent's controller and cached, so Tela_Pai must be
    ''' assigned before the first access.
    ''' </summary>
    Public ReadOnly Property Controlador As Classe_Aviso_Cartoes_Nao_Recebidos
        Get
            If _Controlador Is Nothing Then
                _Controlador = Tela_Pai.Tela_Pai.Controlador.Controlador_Aviso_Cartoes_Nao_Recebidos
            End If
            Return _Controlador
        End Get
    End Property
    Private WithEvents _Controlador As Classe_Aviso_Cartoes_Nao_Recebidos
    Private _Espera_Circular As New S9_Funcoes.Espera_Circular
    Private _Quantidade_Registros_Originais As Long = 0
    Private _Inicializado As Boolean = False
    Public Sub Configurar(Tela_Pai As UC_Telas_Financeiro)
        _Tela_Pai = Tela_Pai
        ' Reading Controlador here triggers the lazy lookup, which works only because the parent
        ' was assigned on the line above.
        Me.DataContext = Controlador
    End Sub

    Private Sub UC_Cartoes_Nao_Recebidos_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Every key is marked handled up front and released in Case Else, so only F1 is kept from
        ' bubbling further.
        e.Handled = True
        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Tela_Grade_Avisos(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Static _gradeLoaded As Boolean = False

        If _gradeLoaded Then Exit Sub
        _gradeLoaded = True
    End Sub

    <DebuggerStepThrough>
    Public Async Sub Atualizar_Grid(Configuracoes_Funcionarios As Classe_Funcionarios_Configuracoes_Avisos)
        ' Async Sub returns to the caller at the first Await, so the caller does not wait for the
        ' focus change or the parent notification.
        Await Dispatcher.InvokeAsync(AddressOf AdvanceFocus)
    End Sub

    Private Sub AdvanceFocus()
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
        ' Reports one finished refresh to the parent screen, which counts completed searches.
        Tela_Pai.Incrementa_Pesquisa_Terminada()
    End Sub

    Private Sub Lista_Alterou_Ordenacao(coluna As Object, e As JaltaRioControls.Alterou_OrdenacaoEventArgs) Handles ListBox_Cartoes_Nao_Recebidos.Alterou_Ordenacao
        If TypeOf e.Coluna Is JaltaRioControls.JaltaRioDataGridColuna_Template Then
            Dim ColunaTemplate = CType(e.Coluna, JaltaRioControls.JaltaRioDataGridColuna_Template)
            ' Only the Cliente template column is affected: sorting by Codigo_Cli_For shows the
            ' template that highlights the code, and any other sort path shows the one that
            ' highlights the name.
            If e.Coluna.Header = "Cliente" Then
                If e.SortMemberPath = "Codigo_Cli_For" Then
                    ColunaTemplate.CellTemplate = CType(Me.FindResource("Template_Cliente_Destaque_Codigo"), DataTemplate)
                Else
                    ColunaTemplate.CellTemplate = CType(Me.FindResource("Template_Cliente_Destaque_Nome"), DataTemplate)
                End If
            End If
        End If
    End Sub
    Public Sub Grava_Log(Descricao As String, Tipo As Funcoes_Util_Dados.Tipo_Log, Optional Buscados As String = "")
        ' Logs at the essential level under the notice module, tagged with this screen and the
        ' current branch's order value.
        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Aviso, Tela_Enum, Tipo, Funcoes_Util_Dados.Nivel_Log.Essencial, Descricao, 0, 0, Buscados,
                       Ambiente.Filial_Atual.Instancia.Ordem, 0, False)
    End Sub


End Class
