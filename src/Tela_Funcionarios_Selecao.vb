Imports System.Windows.Controls
Imports JaltaRioControls
Imports S9_Classes

''' <summary>
''' The employees of the employee area for consultation: the employee selection (Tela_Seleciona_Funcionario) placed in
''' this screen, which holds the area's controllers (ITela_Pai_Funcionarios) and shows the bars the selection asks for:
''' the listing's search (navigation) and, with no changes allowed, the employee's data read-only.
''' </summary>
Public Class Tela_Funcionarios_Selecao
    Inherits JaltaRioTela_Acoplavel
    Implements ITela_Pai_Funcionarios

    Public ReadOnly Property Controlador As New Classe_Pessoas_Funcionarios Implements ITela_Pai_Funcionarios.Controlador

    Private ReadOnly _Selecao As New Tela_Seleciona_Funcionario
    Private ReadOnly _Texto_Busca As New JaltaRioTextBox With {.Margin = New Thickness(0, 0, 6, 6)}

    Public Sub New()
        Dim Raiz As New Grid With {.Name = "Tela_Raiz", .Margin = New Thickness(10)}
        Raiz.RowDefinitions.Add(New RowDefinition With {.Height = GridLength.Auto})
        Raiz.RowDefinitions.Add(New RowDefinition)
        Dim Busca As New DockPanel
        Dim B_Buscar As New JaltaRioButton With {.Content = "Buscar", .Margin = New Thickness(0, 0, 0, 6)}
        DockPanel.SetDock(B_Buscar, Dock.Right)
        Busca.Children.Add(B_Buscar)
        Busca.Children.Add(_Texto_Busca)
        AddHandler B_Buscar.Click, Sub() Buscar()
        Raiz.Children.Add(Busca)
        Grid.SetRow(_Selecao, 1)
        Raiz.Children.Add(_Selecao)
        Content = Raiz
        _Selecao.Define_Tela_Pai(Me)
        Busca.Visibility = If(Controlador.Barra_Navegacao = TipoBarraDeNavegacao.SomenteListagem, Visibility.Visible, Visibility.Collapsed)
        _Selecao.Grid_Edicao.IsEnabled = Controlador.Barra_Acoes <> TipoBarraDeAcoes.SemAlteracoes
        Buscar()
    End Sub

    ''' <summary>Lists the employees whose name, nickname or code holds the text typed.</summary>
    Private Sub Buscar()
        Controlador.Controlador_Funcionarios.Pesquisar(_Texto_Busca.Text)
    End Sub

End Class
