Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls

''' <summary>
''' The basic register of a small table (code, name and the Inativo flag): the rows are listed
''' and edited in place, Novo adds a row with the next free code, Gravar saves them. It is opened
''' by Detalhes_Sub_Tabela.Cadastro_Basico.
''' </summary>
Public Class UC_Cadastro_Basico_Inativo
    Inherits UserControl

    Public Event Fechou()

    Public ReadOnly Property Botoes_Cabecalho As New JaltaRioCabecalho
    Public ReadOnly Property Lista As New JaltaRioDataGrid
    Public ReadOnly Property B_Novo As New JaltaRioButton
    Public ReadOnly Property B_Gravar As New JaltaRioButton
    Public ReadOnly Property B_Fechar As New JaltaRioButton
    Private ReadOnly _Mensagem As New TextBlock With {.Foreground = Media.Brushes.DarkRed, .Margin = New Thickness(5), .TextWrapping = TextWrapping.Wrap}

    Private _Fonte As ICadastro_Basico
    Private _Linhas As System.Collections.ObjectModel.ObservableCollection(Of Object)
    Private ReadOnly _Novas As New List(Of Object)
    Private _Selecionar_Ao_Gravar As Boolean

    ''' <summary>The flags of the rows shown as check columns (field, header), where the rows have them.</summary>
    Protected Overridable ReadOnly Property Marcacoes As Dictionary(Of String, String)
        Get
            Return New Dictionary(Of String, String) From {{"Inativo", "Inativo"}}
        End Get
    End Property

    ''' <summary>True: Novo fills the next free code.</summary>
    Protected Overridable ReadOnly Property Usa_Proximo_Codigo As Boolean
        Get
            Return True
        End Get
    End Property

    Public Sub New()
        Dim Grade As New Grid With {.Background = Media.Brushes.White}
        For i = 0 To 3
            Grade.RowDefinitions.Add(New RowDefinition With {.Height = If(i = 1, New GridLength(1, GridUnitType.Star), GridLength.Auto)})
        Next
        Botoes_Cabecalho.Mostra_Acoplar_Desacoplar = False
        Botoes_Cabecalho.Mostra_Minimizar = False
        Botoes_Cabecalho.Mostra_Maximizar_Restaurar = False
        AddHandler Botoes_Cabecalho.Antes_Fechar, Sub(s, e)
                                                      e.Cancelar = True
                                                      RaiseEvent Fechou()
                                                  End Sub
        Grade.Children.Add(Botoes_Cabecalho)

        Lista.AutoGenerateColumns = False
        Lista.CanUserAddRows = False
        Lista.Margin = New Thickness(5)
        Grid.SetRow(Lista, 1)
        Grade.Children.Add(Lista)

        Grid.SetRow(_Mensagem, 2)
        Grade.Children.Add(_Mensagem)

        Dim Botoes As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Right, .Margin = New Thickness(5)}
        B_Novo.Content = "Novo"
        B_Gravar.Content = "Gravar"
        B_Fechar.Content = "Fechar"
        For Each B In {B_Novo, B_Gravar, B_Fechar}
            B.Margin = New Thickness(5, 0, 0, 0)
            Botoes.Children.Add(B)
        Next
        AddHandler B_Novo.Click, Sub() Novo()
        AddHandler B_Gravar.Click, Sub() Gravar()
        AddHandler B_Fechar.Click, Sub() RaiseEvent Fechou()
        Grid.SetRow(Botoes, 3)
        Grade.Children.Add(Botoes)

        Content = New Border With {.Child = Grade, .BorderThickness = New Thickness(1), .BorderBrush = Media.Brushes.Gray}
        AddHandler PreviewKeyDown, Sub(s, e)
                                       If e.Key = Key.Escape Then
                                           RaiseEvent Fechou()
                                           e.Handled = True
                                       End If
                                   End Sub
    End Sub

    ''' <summary>
    ''' Lists the rows of Fonte for editing. Tamanho_Nome: the longest name accepted; Tamanho_Codigo:
    ''' the longest code (0: any).
    ''' </summary>
    Public Sub Carregar(Fonte As ICadastro_Basico, Titulo As String, Tamanho_Nome As Integer, Selecionar_Ao_Gravar As Boolean,
                        Optional Tamanho_Codigo As Integer = 0)
        _Fonte = Fonte
        _Selecionar_Ao_Gravar = Selecionar_Ao_Gravar
        Botoes_Cabecalho.Titulo = Titulo
        _Novas.Clear()
        _Mensagem.Text = ""

        _Linhas = New System.Collections.ObjectModel.ObservableCollection(Of Object)(Fonte.Listar_Cadastro().Cast(Of Object)())
        Lista.Columns.Clear()
        Dim Estilo_Codigo As New Style(GetType(TextBox))
        If Tamanho_Codigo > 0 Then Estilo_Codigo.Setters.Add(New Setter(TextBox.MaxLengthProperty, Tamanho_Codigo))
        Lista.Columns.Add(New DataGridTextColumn With {.Header = "Código", .Binding = New Data.Binding(Fonte.Campo_Chave), .EditingElementStyle = Estilo_Codigo})
        Dim Estilo_Nome As New Style(GetType(TextBox))
        If Tamanho_Nome > 0 Then Estilo_Nome.Setters.Add(New Setter(TextBox.MaxLengthProperty, Tamanho_Nome))
        Lista.Columns.Add(New DataGridTextColumn With {.Header = "Nome", .Binding = New Data.Binding(Fonte.Campo_Detalhe), .EditingElementStyle = Estilo_Nome, .Width = New DataGridLength(1, DataGridLengthUnitType.Star)})
        Dim Tipo_Linha = If(_Linhas.Count > 0, _Linhas(0), Fonte.Nova_Linha_Cadastro(False)).GetType()
        For Each Marcacao In Marcacoes
            If Tipo_Linha.GetProperty(Marcacao.Key) IsNot Nothing Then
                Lista.Columns.Add(New DataGridCheckBoxColumn With {.Header = Marcacao.Value, .Binding = New Data.Binding(Marcacao.Key)})
            End If
        Next
        Lista.ItemsSource = _Linhas
    End Sub

    Private Sub Novo()
        If _Fonte Is Nothing Then Exit Sub
        Dim Linha = _Fonte.Nova_Linha_Cadastro(Usa_Proximo_Codigo)
        _Novas.Add(Linha)
        _Linhas.Add(Linha)
        Lista.SelectedItem = Linha
        Lista.ScrollIntoView(Linha)
        Lista.CurrentCell = New DataGridCellInfo(Linha, Lista.Columns(If(Usa_Proximo_Codigo, 1, 0)))
        Lista.BeginEdit()
    End Sub

    Private Sub Gravar()
        If _Fonte Is Nothing Then Exit Sub
        Lista.CommitEdit(DataGridEditingUnit.Row, True)
        Try
            _Fonte.Gravar_Cadastro(_Linhas)
            _Novas.Clear()
            _Mensagem.Text = ""
            If _Selecionar_Ao_Gravar AndAlso Lista.SelectedItem IsNot Nothing Then _Fonte.Escolher_Linha(Lista.SelectedItem)
        Catch ex As Exception
            _Mensagem.Text = ex.Message
        End Try
    End Sub

End Class
