Imports System.Collections
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media
Imports System.Windows.Threading

''' <summary>Small helpers of the screens: key filters, clicks on lists and grids, error marks, text and number helpers.</summary>
Public Module Funcoes

    ' The small window of Carrega_Dialogo_Linear (kept as Object so that the text and number helpers of this module load without WPF).
    Private _Dialogo_Linear As Object

#Region "Teclas"

    ''' <summary>Returns the typed text when it is made of digits (and, with Aceita_Sinal, a minus sign); "" rejects it.</summary>
    Public Function Verifica_Tecla_Integer(Tecla As String, Optional Aceita_Sinal As Boolean = True) As String
        If String.IsNullOrEmpty(Tecla) Then Return ""
        For Each C As Char In Tecla
            If Not (Char.IsDigit(C) OrElse (Aceita_Sinal AndAlso C = "-"c)) Then Return ""
        Next
        Return Tecla
    End Function

    ''' <summary>Returns the typed text when it may go into a code field: digits, and letters when Aceita_Letras; "" rejects it.</summary>
    Public Function Verifica_Tecla_Codigo(Tecla As String, Optional Aceita_Letras As Boolean = True) As String
        If String.IsNullOrEmpty(Tecla) Then Return ""
        For Each C As Char In Tecla
            If Not (Char.IsDigit(C) OrElse (Aceita_Letras AndAlso Char.IsLetter(C))) Then Return ""
        Next
        Return Tecla.ToUpperInvariant()
    End Function

    ''' <summary>True when the text is made of digits only.</summary>
    Public Function Somente_Numeros(Texto As String) As Boolean
        Return Not String.IsNullOrEmpty(Texto) AndAlso Texto.All(Function(C) Char.IsDigit(C))
    End Function

#End Region

#Region "Cliques"

    ''' <summary>True when the click fell on an item of a list (not on its empty area or scroll bar).</summary>
    Public Function Verifica_Se_Clicou_ListBoxItem(e As RoutedEventArgs) As Boolean
        Return Ancestral_Antes(Of ListBoxItem, ListBox)(TryCast(e.OriginalSource, DependencyObject))
    End Function

    ''' <summary>True when the click fell on a cell of a grid (not on a header, the empty area or a scroll bar).</summary>
    Public Function Verifica_Se_Clicou_Celula_Grid(e As RoutedEventArgs) As Boolean
        Return Ancestral_Antes(Of DataGridCell, DataGrid)(TryCast(e.OriginalSource, DependencyObject))
    End Function

    Private Function Ancestral_Antes(Of TItem As DependencyObject, TLista As DependencyObject)(Origem As DependencyObject) As Boolean
        Dim Atual As DependencyObject = Origem
        While Atual IsNot Nothing
            If TypeOf Atual Is TItem Then Return True
            If TypeOf Atual Is TLista OrElse TypeOf Atual Is ScrollBar Then Return False
            Atual = If(TypeOf Atual Is Visual OrElse TypeOf Atual Is Media3D.Visual3D,
                       VisualTreeHelper.GetParent(Atual), LogicalTreeHelper.GetParent(Atual))
        End While
        Return False
    End Function

#End Region

#Region "Telas"

    ''' <summary>Clears the error mark (Mensagem_Erro) of every control inside the element.</summary>
    Public Sub Limpa_Mensagens_Erro(Elemento As DependencyObject)
        If Elemento Is Nothing Then Exit Sub
        Dim Vistos As New HashSet(Of DependencyObject)
        Dim Pendentes As New Stack(Of DependencyObject)
        Pendentes.Push(Elemento)
        While Pendentes.Count > 0
            Dim Atual As DependencyObject = Pendentes.Pop()
            If Not Vistos.Add(Atual) Then Continue While
            Dim Propriedade As PropertyInfo = Atual.GetType().GetProperty("Mensagem_Erro", BindingFlags.Public Or BindingFlags.Instance)
            If Propriedade IsNot Nothing AndAlso Propriedade.CanWrite AndAlso Propriedade.PropertyType Is GetType(String) Then
                Propriedade.SetValue(Atual, "")
            End If
            For Each Filho As Object In LogicalTreeHelper.GetChildren(Atual)
                If TypeOf Filho Is DependencyObject Then Pendentes.Push(DirectCast(Filho, DependencyObject))
            Next
            If TypeOf Atual Is Visual Then
                For i As Integer = 0 To VisualTreeHelper.GetChildrenCount(Atual) - 1
                    Pendentes.Push(VisualTreeHelper.GetChild(Atual, i))
                Next
            End If
        End While
    End Sub

    ''' <summary>Gives the focus to the element once the screen has finished what it is doing.</summary>
    Public Sub Focar_Elemento(Elemento As UIElement)
        If Elemento Is Nothing Then Exit Sub
        Elemento.Dispatcher.BeginInvoke(DispatcherPriority.Input, New Action(Sub() Elemento.Focus()))
    End Sub

    ''' <summary>
    ''' After a search: the rows found go into the grid that asked for it (Sender), the first one chosen, and the grid
    ''' takes the focus, as a key down would go on in it; then Nome_do_Metodo, when given, is called on Sender with
    ''' its arguments.
    ''' </summary>
    Public Sub Focus_ItemSource_DataGrid_KeyDown(Itemsource As IEnumerable, Sender As Object, Nome_do_Metodo As String, Argumentos_do_Metodo As Object())
        Dim Grade = TryCast(Sender, Selector)
        If Grade IsNot Nothing Then
            If Itemsource IsNot Nothing AndAlso Grade.ItemsSource IsNot Itemsource Then Grade.ItemsSource = Itemsource
            If Grade.Items.Count > 0 AndAlso Grade.SelectedIndex < 0 Then Grade.SelectedIndex = 0
            Focar_Elemento(Grade)
        End If
        If Sender IsNot Nothing AndAlso Not String.IsNullOrEmpty(Nome_do_Metodo) Then
            CallByName(Sender, Nome_do_Metodo, CallType.Method, If(Argumentos_do_Metodo, New Object() {}))
        End If
    End Sub

    ''' <summary>
    ''' Whether the text is a valid CPF (11 digits) or CNPJ (14 digits): its punctuation aside, the two check digits
    ''' agree with the others (modulo 11) and the digits are not all the same. Anything else is not valid.
    ''' </summary>
    Public Function Verifica_CNPJ_CPF(Documento As String) As Boolean
        Dim Digitos = Manuseio_Strings.Limpa_CPF_CNPJ(Documento)
        If (Digitos.Length <> 11 AndAlso Digitos.Length <> 14) OrElse Digitos.Distinct().Count() = 1 Then Return False
        For Posicao As Integer = Digitos.Length - 2 To Digitos.Length - 1
            Dim Soma As Integer = 0
            For I As Integer = 0 To Posicao - 1
                ' CPF weights run down from Posicao + 1 to 2; CNPJ weights run down to 2 and start again at 9.
                Dim Peso As Integer = If(Digitos.Length = 11, Posicao + 1 - I, (Posicao - 1 - I) Mod 8 + 2)
                Soma += (AscW(Digitos(I)) - 48) * Peso
            Next
            Dim Resto As Integer = Soma Mod 11
            If AscW(Digitos(Posicao)) - 48 <> If(Resto < 2, 0, 11 - Resto) Then Return False
        Next
        Return True
    End Function

    ''' <summary>Shows a small window with a text and a running bar until Fecha_Dialogo_Linear.</summary>
    Public Sub Carrega_Dialogo_Linear(Texto As String)
        Fecha_Dialogo_Linear()
        Dim Painel As New StackPanel With {.Margin = New Thickness(20)}
        Painel.Children.Add(New TextBlock With {.Text = Texto, .TextWrapping = TextWrapping.Wrap, .Margin = New Thickness(0, 0, 0, 10)})
        Painel.Children.Add(New ProgressBar With {.IsIndeterminate = True, .Height = 12})
        Dim Janela As New Window With {.Content = Painel, .Width = 360, .SizeToContent = SizeToContent.Height,
                                           .WindowStyle = WindowStyle.ToolWindow, .ResizeMode = ResizeMode.NoResize,
                                           .ShowInTaskbar = False, .Topmost = True,
                                           .WindowStartupLocation = WindowStartupLocation.CenterScreen}
        If Application.Current IsNot Nothing AndAlso Application.Current.MainWindow IsNot Nothing AndAlso
           Application.Current.MainWindow.IsVisible Then
            Janela.Owner = Application.Current.MainWindow
            Janela.WindowStartupLocation = WindowStartupLocation.CenterOwner
        End If
        _Dialogo_Linear = Janela
        Janela.Show()
    End Sub

    Public Sub Fecha_Dialogo_Linear()
        If _Dialogo_Linear Is Nothing Then Exit Sub
        DirectCast(_Dialogo_Linear, Window).Close()
        _Dialogo_Linear = Nothing
    End Sub

#End Region

#Region "Textos e listas"

    ''' <summary>The value with zeros on the left up to the number of digits.</summary>
    Public Function Formato_Para_Digitos(Valor As Object, Digitos As Integer) As String
        Return Convert.ToString(Valor).Trim().PadLeft(Digitos, "0"c)
    End Function

    ''' <summary>The messages of the exception and of its inner exceptions, one per line.</summary>
    Public Function Monta_String_Excecoes(Excecao As Exception) As String
        Dim Linhas As New List(Of String)
        Dim Atual As Exception = Excecao
        While Atual IsNot Nothing
            If Not Linhas.Contains(Atual.Message) Then Linhas.Add(Atual.Message)
            Atual = Atual.InnerException
        End While
        Return String.Join(Environment.NewLine, Linhas)
    End Function

    ''' <summary>True for Nothing, DBNull, an empty or blank text and an empty list.</summary>
    Public Function IsNullOrNothingOrEmpty(Valor As Object) As Boolean
        If Valor Is Nothing OrElse TypeOf Valor Is DBNull Then Return True
        If TypeOf Valor Is String Then Return String.IsNullOrWhiteSpace(CStr(Valor))
        If TypeOf Valor Is IEnumerable Then Return Not DirectCast(Valor, IEnumerable).GetEnumerator().MoveNext()
        Return False
    End Function

    ''' <summary>True when the list (or the Lista of a detail object) holds items.</summary>
    Public Function Verifica_Lista_Limpa(Lista As Object) As Boolean
        If Lista Is Nothing Then Return False
        If TypeOf Lista Is IEnumerable AndAlso Not TypeOf Lista Is String Then Return DirectCast(Lista, IEnumerable).GetEnumerator().MoveNext()
        Dim Propriedade As PropertyInfo = Lista.GetType().GetProperty("Lista")
        If Propriedade IsNot Nothing Then Return Verifica_Lista_Limpa(Propriedade.GetValue(Lista))
        Return True
    End Function

#End Region

    ''' <summary>Lists read from the database for the screens' combos.</summary>
    Public Class Dados

        ''' <summary>
        ''' The price tables the employee may use (his rows of View_Funcionarios_Tab_Bloqueadas_Tabelas_Preco that are
        ''' not blocked, inactive ones only with Incluir_Inativas), by order. Local names where the list is used; the
        ''' rows hold no place of use, so each place gets every table released to the employee.
        ''' </summary>
        Public Shared Function Retorna_Tabelas_Preco_Liberadas(Ordem_Funcionario As Integer, Local As S9_Ambiente.Enumerador.Local_Tabela_Preco,
                                                               Incluir_Inativas As Boolean) As List(Of S9_Classe_Dados.View_Funcionarios_Tab_Bloqueadas_Tabelas_Preco)
            Using Contexto As S9_Classe_Dados.S9DbContext = S9_Classe_Dados.S9DbContext.Conectar_S9_Real()
                Return Contexto.Set(Of S9_Classe_Dados.View_Funcionarios_Tab_Bloqueadas_Tabelas_Preco)().
                    Where(Function(T) T.Ordem_Funcionario = Ordem_Funcionario AndAlso T.Ordem > 0 AndAlso (Incluir_Inativas OrElse Not T.Inativo)).
                    OrderBy(Function(T) T.Ordem).ToList()
            End Using
        End Function

        ''' <summary>
        ''' The price tables for a combo of the settings screens: Somente_Ativas leaves out the tables marked inactive,
        ''' Incluir_Nenhuma puts first an empty row (Ordem 0) so that the setting may be left without a table,
        ''' Ordenar_Por_Codigo / Ordenar_Por_Nome order them by order number or by name (the code first when both),
        ''' Somente_Liberadas_Usuario keeps those the current employee may use. Local names where the list is used; the
        ''' rows hold no place of use (as in Retorna_Tabelas_Preco_Liberadas).
        ''' </summary>
        Public Shared Function Retorna_Tabelas_Preco(Optional Somente_Ativas As Boolean = True,
                                                     Optional Incluir_Nenhuma As Boolean = False,
                                                     Optional Ordenar_Por_Codigo As Boolean = True,
                                                     Optional Ordenar_Por_Nome As Boolean = False,
                                                     Optional Local As S9_Ambiente.Enumerador.Local_Tabela_Preco = S9_Ambiente.Enumerador.Local_Tabela_Preco.Todos,
                                                     Optional Somente_Liberadas_Usuario As Boolean = False) As List(Of S9_Classe_Dados.Tabelas_Preco)
            Using Contexto As S9_Classe_Dados.S9DbContext = S9_Classe_Dados.S9DbContext.Conectar_S9_Real()
                Dim Tabelas As IEnumerable(Of S9_Classe_Dados.Tabelas_Preco) = Contexto.Set(Of S9_Classe_Dados.Tabelas_Preco)().Where(Function(T) T.Ordem > 0).ToList()
                If Somente_Ativas OrElse Somente_Liberadas_Usuario Then
                    Dim Liberacoes = Contexto.Set(Of S9_Classe_Dados.View_Funcionarios_Tab_Bloqueadas_Tabelas_Preco)().ToList()
                    If Somente_Ativas Then
                        Dim Inativas = Liberacoes.Where(Function(L) L.Inativo).Select(Function(L) L.Ordem).ToList()
                        Tabelas = Tabelas.Where(Function(T) Not Inativas.Contains(T.Ordem))
                    End If
                    If Somente_Liberadas_Usuario Then
                        Dim Ordem_Funcionario As Integer = S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Ordem
                        Dim Liberadas = Liberacoes.Where(Function(L) L.Ordem_Funcionario = Ordem_Funcionario).Select(Function(L) L.Ordem).ToList()
                        Tabelas = Tabelas.Where(Function(T) Liberadas.Contains(T.Ordem))
                    End If
                End If
                If Ordenar_Por_Codigo Then
                    Tabelas = Tabelas.OrderBy(Function(T) T.Ordem)
                ElseIf Ordenar_Por_Nome Then
                    Tabelas = Tabelas.OrderBy(Function(T) T.Nome)
                End If
                Dim Lista = Tabelas.ToList()
                If Incluir_Nenhuma Then Lista.Insert(0, New S9_Classe_Dados.Tabelas_Preco With {.Ordem = 0, .Nome = ""})
                Return Lista
            End Using
        End Function

    End Class

    ''' <summary>Menu helpers.</summary>
    Public Class Menus
        ''' <summary>The key, in capitals, of the menu item a click came from (the item itself or the one holding the
        ''' clicked part): the name of the element its header is, else the item's name, else its Tag, else its header's Tag
        ''' (an item written as a TextBlock "Menu_Configurar_Tela" gives "MENU_CONFIGURAR_TELA", the item named or not).</summary>
        Public Shared Function Retorna_Menu_Clicado(Origem As Object) As String
            Dim Atual As DependencyObject = TryCast(Origem, DependencyObject)
            While Atual IsNot Nothing
                If TypeOf Atual Is MenuItem Then
                    Dim Item = DirectCast(Atual, MenuItem)
                    Dim Cabecalho = TryCast(Item.Header, FrameworkElement)
                    Return Chave_Menu(If(Cabecalho Is Nothing, Nothing, Cabecalho.Name), Item.Name, Item.Tag, If(Cabecalho Is Nothing, Nothing, Cabecalho.Tag))
                End If
                Atual = If(TypeOf Atual Is Visual, VisualTreeHelper.GetParent(Atual), LogicalTreeHelper.GetParent(Atual))
            End While
            Dim Elemento = TryCast(Origem, FrameworkElement)
            Return If(Elemento Is Nothing, "", Chave_Menu(Elemento.Name, Elemento.Tag))
        End Function

        ''' <summary>The first of the values that is a text not empty, in capitals ("" when none is).</summary>
        Private Shared Function Chave_Menu(ParamArray Valores As Object()) As String
            For Each Valor In Valores
                If TypeOf Valor Is String AndAlso CStr(Valor) <> "" Then Return CStr(Valor).ToUpper()
            Next
            Return ""
        End Function
    End Class

    ''' <summary>Text helpers.</summary>
    Public Class Manuseio_Strings
        ''' <summary>The CPF/CNPJ without its punctuation (. - / and spaces); Somente_Digitos drops every other character too.</summary>
        Public Shared Function Limpa_CPF_CNPJ(Texto As String, Optional Somente_Digitos As Boolean = True) As String
            If Texto Is Nothing Then Return ""
            If Somente_Digitos Then Return New String(Texto.Where(Function(C) Char.IsDigit(C)).ToArray())
            Return Texto.Replace(".", "").Replace("-", "").Replace("/", "").Replace(" ", "")
        End Function
    End Class

    ''' <summary>Pictures chosen by the user for the photo fields.</summary>
    Public Class Arquivos_Fotos
        ''' <summary>
        ''' Asks for a picture file and returns it as JPEG text (base 64), reduced to fit Largura x Altura and to at most
        ''' Tamanho_Maximo_KB. A cancelled choice returns "" with Mensagem empty; a file that cannot be used returns ""
        ''' with the reason in Mensagem.
        ''' </summary>
        Public Shared Function Le_Foto_JPG(Tamanho_Maximo_KB As Integer, ByRef Mensagem As String,
                                           Optional Largura As Integer = 800, Optional Altura As Integer = 600) As String
            Mensagem = ""
            Dim Escolha As New Microsoft.Win32.OpenFileDialog With {
                .Filter = "Imagens|*.jpg;*.jpeg;*.png;*.bmp;*.gif|Todos os arquivos|*.*", .Title = "Selecione a foto"}
            If Escolha.ShowDialog() <> True Then Return ""
            Try
                Dim Original As New Imaging.BitmapImage
                Original.BeginInit()
                Original.CacheOption = Imaging.BitmapCacheOption.OnLoad
                Original.UriSource = New Uri(Escolha.FileName)
                Original.EndInit()
                Dim Escala As Double = Math.Min(1, Math.Min(Largura / Original.PixelWidth, Altura / Original.PixelHeight))
                Dim Reduzida As Imaging.BitmapSource = New Imaging.TransformedBitmap(Original, New ScaleTransform(Escala, Escala))
                For Qualidade As Integer = 90 To 10 Step -10
                    Dim Codificador As New Imaging.JpegBitmapEncoder With {.QualityLevel = Qualidade}
                    Codificador.Frames.Add(Imaging.BitmapFrame.Create(Reduzida))
                    Using Fluxo As New IO.MemoryStream
                        Codificador.Save(Fluxo)
                        If Fluxo.Length <= Tamanho_Maximo_KB * 1024L OrElse Qualidade = 10 Then
                            If Fluxo.Length > Tamanho_Maximo_KB * 1024L Then
                                Mensagem = "A foto é grande demais (máximo de " & Tamanho_Maximo_KB & " KB)."
                                Return ""
                            End If
                            Return Convert.ToBase64String(Fluxo.ToArray())
                        End If
                    End Using
                Next
            Catch ex As Exception When TypeOf ex Is NotSupportedException OrElse TypeOf ex Is IO.IOException OrElse TypeOf ex Is UnauthorizedAccessException
                Mensagem = "Não foi possível ler a foto: " & ex.Message
            End Try
            Return ""
        End Function
    End Class

    ''' <summary>Money helpers.</summary>
    Public Class Financeiras_Matematicas
        ''' <summary>Rounds the value in place to the number of decimal places (0 to 3), halves away from zero.</summary>
        Public Shared Sub Arredonda_Valor(ByRef Valor As Decimal, Casas_Decimais As Integer)
            Valor = Math.Round(Valor, Math.Max(0, Math.Min(Casas_Decimais, 28)), MidpointRounding.AwayFromZero)
        End Sub
    End Class

    ''' <summary>Pictures of what the screen shows.</summary>
    Public Class Auxiliar_ScreenShot
        ''' <summary>
        ''' The element as drawn on screen, at the resolution given (dots per inch across and down, the screen's for a
        ''' sharp picture), as a PNG image in a stream positioned at its start.
        ''' </summary>
        Public Shared Function Gera_Stream_ScreenShot(Elemento As FrameworkElement, Dpi_X As Double, Dpi_Y As Double) As IO.MemoryStream
            Dim Largura = Math.Max(1, CInt(Math.Ceiling(Elemento.ActualWidth * Dpi_X / 96)))
            Dim Altura = Math.Max(1, CInt(Math.Ceiling(Elemento.ActualHeight * Dpi_Y / 96)))
            Dim Desenho As New DrawingVisual
            Using Contexto = Desenho.RenderOpen()
                Contexto.DrawRectangle(New VisualBrush(Elemento), Nothing, New Rect(0, 0, Elemento.ActualWidth, Elemento.ActualHeight))
            End Using
            Dim Imagem As New Imaging.RenderTargetBitmap(Largura, Altura, Dpi_X, Dpi_Y, PixelFormats.Pbgra32)
            Imagem.Render(Desenho)
            Dim Codificador As New Imaging.PngBitmapEncoder
            Codificador.Frames.Add(Imaging.BitmapFrame.Create(Imagem))
            Dim Fluxo As New IO.MemoryStream
            Codificador.Save(Fluxo)
            Fluxo.Position = 0
            Return Fluxo
        End Function
    End Class

End Module
