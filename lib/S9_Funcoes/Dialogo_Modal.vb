Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

''' <summary>
''' Message window that holds the caller until it is answered: Mostrar shows it over the active window and returns
''' the text of the button chosen (the default button, Botao_Padrao, when the window is closed without a choice).
''' </summary>
Public Class Dialogo_Modal
    Inherits Window

    ''' <summary>The message.</summary>
    Public Property Texto As String = ""

    Public Property Textos_Botoes As New List(Of String) From {"OK"}
    Public Property Estilos_Botoes As New List(Of String)
    Public Property Botao_Padrao As String = ""
    Public Property Tamanho As Tamanhos_Dialogo_Modal = Tamanhos_Dialogo_Modal.Padrao

    ''' <summary>Text of the button chosen.</summary>
    Public Property Botao_Selecionado As String = ""

    ''' <summary>Long messages scroll inside the window instead of growing it.</summary>
    Public Property Com_Rolagem As Boolean

    Public Sub New()
        WindowStyle = WindowStyle.ToolWindow
        ResizeMode = ResizeMode.NoResize
        ShowInTaskbar = False
        SizeToContent = SizeToContent.Height
        WindowStartupLocation = WindowStartupLocation.CenterScreen
        AddHandler Loaded, Sub() Montar()
        AddHandler Closing, Sub() If Botao_Selecionado = "" Then Botao_Selecionado = Resposta_Sem_Escolha()
    End Sub

    Private Function Resposta_Sem_Escolha() As String
        If Botao_Padrao <> "" Then Return Botao_Padrao
        Return If(Textos_Botoes.Count > 0, Textos_Botoes(Textos_Botoes.Count - 1), "")
    End Function

    Private Sub Montar()
        Width = Dialogo.Medidas(Tamanho).Width
        MinHeight = Dialogo.Medidas(Tamanho).Height
        Dim Corpo As New DockPanel With {.Margin = New Thickness(16, 12, 16, 12)}
        Dim Painel_Botoes As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Right,
                                                  .Margin = New Thickness(0, 12, 0, 0)}
        DockPanel.SetDock(Painel_Botoes, Dock.Bottom)
        Dim Indice_Padrao As Integer = Textos_Botoes.IndexOf(Botao_Padrao)
        Dim Inicial As Button = Nothing
        For i As Integer = 0 To Textos_Botoes.Count - 1
            Dim Texto_Botao As String = Textos_Botoes(i)
            Dim B As New Button With {.Content = Texto_Botao, .MinWidth = 80, .Margin = New Thickness(6, 0, 0, 0),
                                      .Padding = New Thickness(10, 4, 10, 4)}
            If i < Estilos_Botoes.Count Then
                Dim Estilo As Style = TryCast(TryFindResource(Estilos_Botoes(i)), Style)
                If Estilo IsNot Nothing AndAlso (Estilo.TargetType Is Nothing OrElse Estilo.TargetType.IsAssignableFrom(GetType(Button))) Then B.Style = Estilo
            End If
            B.IsDefault = If(Indice_Padrao >= 0, i = Indice_Padrao, i = 0)
            B.IsCancel = If(Indice_Padrao >= 0, i = Indice_Padrao, i = Textos_Botoes.Count - 1)
            AddHandler B.Click, Sub()
                                    Botao_Selecionado = Texto_Botao
                                    Close()
                                End Sub
            If B.IsDefault Then Inicial = B
            Painel_Botoes.Children.Add(B)
        Next
        Corpo.Children.Add(Painel_Botoes)
        Dim Mensagem As New TextBlock With {.Text = Texto, .TextWrapping = TextWrapping.Wrap, .TextAlignment = TextAlignment.Center,
                                            .VerticalAlignment = VerticalAlignment.Center}
        If Com_Rolagem Then
            Corpo.Children.Add(New ScrollViewer With {.Content = Mensagem, .MaxHeight = 360, .Focusable = False,
                                                      .VerticalScrollBarVisibility = ScrollBarVisibility.Auto})
        Else
            Corpo.Children.Add(Mensagem)
        End If
        Content = Corpo
        If Inicial IsNot Nothing Then Inicial.Focus()
    End Sub

    ''' <summary>Shows the message and waits for the answer; returns the text of the button chosen.</summary>
    Public Shared Function Mostrar(Titulo As String, Optional Mensagem As String = "", Optional Retorno_Foco As Object = Nothing,
                                   Optional Botoes As Object = Nothing, Optional Estilos_Botoes As Object = Nothing,
                                   Optional Padrao_Escape As Boolean = False, Optional Botao_Padrao As Object = "",
                                   Optional Tamanho As Tamanhos_Dialogo_Modal = S9_Funcoes.Tamanhos_Dialogo_Modal.Padrao,
                                   Optional Texto As String = Nothing, Optional Controle As Object = Nothing,
                                   Optional Botoes_CollView As Object = Nothing, Optional Botao_Exibir As Object = Nothing,
                                   Optional Somente_Exibir As Object = Nothing, Optional Estilo_Botoes As Object = Nothing,
                                   Optional Estilos_Botao As Object = Nothing, Optional Botao_Cancelar As Object = Nothing,
                                   Optional Padrao_e_Canto As Object = Nothing) As String
        Return Mostrar_Janela(New Dialogo_Modal, Titulo, Mensagem, Retorno_Foco, Botoes, Estilos_Botoes, Botao_Padrao, Tamanho,
                              Texto, Controle, Botoes_CollView, Botao_Exibir, Somente_Exibir, Estilo_Botoes, Estilos_Botao,
                              Botao_Cancelar, Padrao_e_Canto)
    End Function

    Friend Shared Function Mostrar_Janela(Janela As Dialogo_Modal, Titulo As String, Mensagem As String, Retorno_Foco As Object,
                                          Botoes As Object, Estilos_Botoes As Object, Botao_Padrao As Object,
                                          Tamanho As Tamanhos_Dialogo_Modal, Texto As String, Controle As Object,
                                          Botoes_CollView As Object, Botao_Exibir As Object, Somente_Exibir As Object,
                                          Estilo_Botoes As Object, Estilos_Botao As Object, Botao_Cancelar As Object,
                                          Padrao_e_Canto As Object) As String
        With Janela
            .Title = Titulo
            .Texto = If(String.IsNullOrEmpty(Mensagem), If(Texto, ""), Mensagem)
            .Textos_Botoes = Dialogo.Textos_Dos_Botoes(Botoes, Botoes_CollView, Botao_Exibir, Somente_Exibir)
            .Tamanho = Tamanho
        End With
        For Each Estilos As Object In {Estilos_Botoes, Estilo_Botoes, Estilos_Botao}
            If TypeOf Estilos Is IEnumerable(Of String) Then Janela.Estilos_Botoes = DirectCast(Estilos, IEnumerable(Of String)).ToList() : Exit For
            If TypeOf Estilos Is String Then Janela.Estilos_Botoes = New List(Of String) From {CStr(Estilos)} : Exit For
        Next
        For Each Padrao As Object In {Botao_Padrao, Botao_Cancelar, Padrao_e_Canto}
            If TypeOf Padrao Is String AndAlso CStr(Padrao) <> "" Then Janela.Botao_Padrao = CStr(Padrao) : Exit For
        Next
        If Application.Current IsNot Nothing Then
            Dim Dono As Window = Application.Current.Windows.OfType(Of Window)().FirstOrDefault(Function(J) J.IsActive)
            If Dono Is Nothing Then Dono = Application.Current.MainWindow
            If Dono IsNot Nothing AndAlso Dono IsNot Janela AndAlso Dono.IsVisible Then
                Janela.Owner = Dono
                Janela.WindowStartupLocation = WindowStartupLocation.CenterOwner
            End If
        End If
        Janela.ShowDialog()
        Dim Foco As UIElement = TryCast(If(Retorno_Foco, Controle), UIElement)
        If Foco IsNot Nothing Then Foco.Focus()
        Return Janela.Botao_Selecionado
    End Function

End Class
