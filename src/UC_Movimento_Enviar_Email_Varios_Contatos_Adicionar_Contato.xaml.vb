' A WPF user control that lets the user pick one or more contacts from a supplied collection and
' hands the picks back to the caller through an event. The constructor styles the outer border
' from a resource dictionary, shows the given name and binds the list. Confirm (button or F2)
' demands at least one selection and then passes Ocultar_Tela a callback that raises Adicionou
' with the chosen contacts. Back (button or Escape) passes a callback that raises Fechou instead.
Imports System.Collections.ObjectModel
Imports System.Windows.Controls.Primitives
Imports System.Windows.Threading
Imports System.Windows.Media.Animation
Imports System.Windows.TextAlignment
Imports S9_Ambiente.Ambiente
Imports S9_Classe_Dados
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Dialogo
Imports JaltaRio_Funcoes.Ex_Enumeradores
Imports JaltaRio_Funcoes.Observable
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Funcoes.Tamanhos_Dialogo_Modal
Imports System.Windows.Input

Public Class UC_Movimento_Enviar_Email_Varios_Contatos_Adicionar_Contato

    ' ====================================================================================================      
    ' Código     
    ' ====================================================================================================       

#Region "Objetos"

    ''' <summary>
    ''' Host grid passed to the warning dialog shown when nothing is selected.
    ''' </summary>
    Dim _Container_Raiz As Grid
    Dim _Container_Desabilitar As Grid

#End Region

#Region "Construtores"

    Public Sub New(Container_Raiz As Grid, Container_Desabilitar As Grid, _
                  Lista_Contatos As ObservableCollection(Of Cli_For_Contatos), _
                  Nome_Cli_For As String, _
                  Borda_Fundo_Modulo As Estilo_Borda_Fundo_Modulos)

        InitializeComponent()

        Me._Container_Raiz = Container_Raiz
        Me._Container_Desabilitar = Container_Desabilitar

        ' The Style key is built from the module's border style value and looked up in the
        ' Bordas_Shapes dictionary.
        Me.BordaExterna_Contatos.Style = CType(Dicionario_Recursos("/S9_Recursos;component/Bordas_Shapes.xaml", Ler_Nome(Borda_Fundo_Modulo)), Style)
        TextBlock_Nome_Cli_For.Text = Nome_Cli_For
        Me.ListBox_Contatos.ItemsSource = Lista_Contatos

    End Sub

#End Region

#Region "Tela"

#Region "Eventos"

#Region "Tela"

    Public Event Adicionou(Contatos_Selecionados As ObservableCollection(Of Cli_For_Contatos))
    Public Event Fechou()

    Private Sub UC_Movimento_Enviar_Email_Varios_Contatos_Adicionar_Contato_KeyDown(sender As Object, e As KeyEventArgs) _
                    Handles Me.KeyDown

        ' Assumes the key is handled, so F2 and Escape stop here; Case Else clears the flag so
        ' every other key keeps its normal routing.
        e.Handled = True

        Select Case e.Key

            Case Key.F2

                ' Shortcuts respect the button state, so a disabled button cannot be triggered
                ' from the keyboard.
                If Me.B_Confirmar.IsEnabled Then B_Confirmar_Click()

            Case Key.Escape

                If Me.B_Voltar.IsEnabled Then B_Voltar_Click()

            Case Else

                e.Handled = False

        End Select

    End Sub

#End Region

#Region "Botões"


    Private Sub B_Confirmar_Click() Handles B_Confirmar.Click

        ' With an empty selection a warning is shown and the screen stays open.
        If Me.ListBox_Contatos.SelectedItems.Count = 0 Then

            Exibir(Me._Container_Raiz, Me.Tela_Em_Si, "Atenção", _
                   "Selecione pelo menos um contato para adicionar.", , , _
                   False, , S9_Funcoes.Tamanhos_Dialogo_Modal.Media, , Me.B_Confirmar)

            Exit Sub

        End If

        ' The selection is captured before hiding so the lambda raises the event with these
        ' contacts.
        Dim Contatos_Selecionados As ObservableCollection(Of Cli_For_Contatos) = ToObservableCollection(Of Cli_For_Contatos)(Me.ListBox_Contatos.SelectedItems)

        ' - Esconde a tela          
        Ocultar_Tela(Me, , , , Sub() RaiseEvent Adicionou(Contatos_Selecionados))

    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        Ocultar_Tela(Me, , , , Sub() RaiseEvent Fechou())

    End Sub

#End Region

#End Region

#End Region

#Region "Métodos"

    ''' <summary>
    ''' Loads the dictionary from a relative component URI on every call and returns the entry
    ''' stored under the given key; a missing key yields Nothing.
    ''' </summary>
    Private Function Dicionario_Recursos(ByVal url As String, ByVal item As String) As Object

        ' ================================================================================

        Dim _Dictionary As ResourceDictionary
        Dim _System_Uri As New Uri(url, UriKind.Relative)
        Dim r As Object

        ' ================================================================================

        _Dictionary = Application.LoadComponent(_System_Uri)
        r = New Object
        r = _Dictionary.Item(item)

        ' ================================================================================

        Return r

        ' ================================================================================

    End Function

#End Region

End Class
