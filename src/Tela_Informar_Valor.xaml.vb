' Asks the user for a decimal value, with a caption and integer and decimal digit limits set at
' construction. It can also apply an outer border style looked up in a shared resource dictionary.
' F2 or the confirm button raises Confirmou with the field's current value, and Escape or the back
' button raises Voltar. The panel never closes itself, so the listener has to remove it. On load,
' focus moves forward from the control itself so typing can start without a click.
Imports System.Windows
Imports System.Windows.Input

Public Class Tela_Informar_Valor
    Public Event Confirmou(ByVal Valor As Decimal)
    Public Event Voltar()

    ''' <summary>
    ''' Inicializar runs after InitializeComponent because the named controls it sets only exist
    ''' from that point.
    ''' </summary>
    Public Sub New(ByVal Titulo As String, ByVal Borda_Fundo_Modulo As S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos, ByVal Casas_Inteiras As Integer, ByVal Casas_Decimais As Integer)
        MyBase.New()

        'This call is required by the designer.
        Me.InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

        Inicializar(Titulo, Casas_Inteiras, Casas_Decimais, Borda_Fundo_Modulo)
    End Sub

    Private Sub Inicializar(ByVal Titulo As String, ByVal Casas_Inteiras As Integer, ByVal Casas_Decimais As Integer, ByVal Borda_Fundo_Modulo As S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos)
        Cabecalho.Text = Titulo
        Campo_Valor.Casas_Decimais = Casas_Decimais
        Campo_Valor.Casas_Inteiras = Casas_Inteiras

        '**** Bordas Externas
        If Borda_Fundo_Modulo = S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Sem_Fundo Then
            '... Não faz nada
        Else
            ' The enum member's name is used as the resource key, so each border option needs a
            ' style with exactly that name. A missing key yields Nothing and leaves the current
            ' style in place.
            Dim Recurso_Temp As Object = Dicionario_Recursos("/S9_Recursos;component/Bordas_Shapes.xaml", JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Borda_Fundo_Modulo))
            If Recurso_Temp IsNot Nothing Then Borda_Externa.Style = DirectCast(Recurso_Temp, Style)
        End If
    End Sub

    Private Function Dicionario_Recursos(ByVal url As String, ByVal item As String) As Object
        'Neste exemplo, o XAML que contém o Dicionário de Recursos encontra-se numa Class Library.
        'A url deverá ser da seguinte forma:
        '{"/Nome_da_Class_Library;component/Caminho/Nome_Dicionario_Recursos.xaml"}
        '"/S9_Recursos;component/Bordas_Shapes.xaml", "Sombra_Social_1"
        Dim uri As New Uri(url, UriKind.Relative)
        ' The dictionary is loaded and parsed again on every call; the URL must be a relative pack
        ' URI in the form described above.
        Dim dic As ResourceDictionary = DirectCast(Application.LoadComponent(uri), ResourceDictionary)
        Dim recurso As New Object
        'Retornar item
        recurso = dic.Item(item)
        Return recurso
    End Function

#Region " *** Principal *** "

    Private Sub Tela_Informar_Valor_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front and reset only in the Case Else branch, so F2 and Escape stop
        ' here while other keys keep routing.
        e.Handled = True

        Select Case e.Key
            Case Key.F2 : Button_Confirmar_Valor_Click()
            Case Key.Escape : Button_Voltar_Click()
            Case Else : e.Handled = False
        End Select
    End Sub

#End Region

#Region " *** Informar Valor *** "

    Private Sub Button_Confirmar_Valor_Click() Handles Button_Confirmar_Valor.Click
        RaiseEvent Confirmou(Campo_Valor.Valor)
    End Sub

    Private Sub Button_Voltar_Click() Handles Button_Voltar.Click
        RaiseEvent Voltar()
    End Sub

#End Region

#Region " **** Script Teclado "

    Private Sub Tela_Informar_Valor_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

#End Region


End Class
