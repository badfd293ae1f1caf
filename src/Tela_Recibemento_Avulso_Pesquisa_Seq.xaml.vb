' Runs a small dialog in which the user types a sequence and confirms or cancels a search on a
' Classe_Recebimento_Avulso controller passed to the constructor, which also becomes the
' DataContext. OK, or Enter in Text_Sequencia, runs either a general or a sequence search on the
' controller, then hides the dialog with a 300 animation. Cancel or Escape hides it without
' searching. The text box accepts no spaces, and no characters that Funcoes.Verifica_Tecla_Integer
' rejects.
Imports S9_Classes
Imports S9_Funcoes
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls

Partial Public Class Tela_Recibemento_Avulso_Pesquisa_Seq
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Sub Envia_Propriedade_Alterada(Nome_Propriedade As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Nome_Propriedade))
    End Sub

    Public Event Confirmou_Sequencia(Sequencia As String)

    Private _Controlador As Classe_Recebimento_Avulso

    Private _Texto_Sequencia As String
    Public Property Texto_Sequencia As String
        Get
            Return _Texto_Sequencia
        End Get
        Set(ByVal value As String)
            _Texto_Sequencia = value
            Envia_Propriedade_Alterada("Texto_Sequencia")

        End Set
    End Property

    Private Sub B_Cancelar_Click() Handles B_Cancelar.Click

        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)
    End Sub

    Private Sub B_OK_Click(sender As Object, e As RoutedEventArgs) Handles B_OK.Click

        ' The value checked is the controller's Texto_Sequencia, not this class's property.
        ' Nothing or "" runs the unfiltered Pesquisar, while any other text, e.g. "15", runs
        ' Pesquisar_Sequencia.
        If Me._Controlador.Texto_Sequencia Is Nothing Or Me._Controlador.Texto_Sequencia = "" Then
            Me._Controlador.Pesquisar()
        Else
            Me._Controlador.Pesquisar_Sequencia()
        End If
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)

    End Sub

    Public Sub New(Controlador As Classe_Recebimento_Avulso)

        ' Esta chamada é necessária ao designer.
        InitializeComponent()

        ' Adicione quaisquer inicializações após a chamada a InitializeComponent().
        Me._Controlador = Controlador
        ' Bindings in the markup resolve against the controller rather than this dialog.
        Me.DataContext = Me._Controlador
    End Sub

    Private Sub Text_Sequencia_KeyDown(sender As Object, e As KeyEventArgs) Handles Text_Sequencia.KeyDown
        If e.Key = Key.Enter Then
            Me.B_OK.Focus()
            ' Focus moves to OK before its handler is reused, so focus has left Text_Sequencia
            ' when the controller's value is read.
            Me.B_OK_Click(sender:=sender, e:=e)
        End If
    End Sub

    Private Sub Tela_Recibemento_Avulso_Pesquisa_Seq_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front and reset in Case Else, so only Escape stops here and other keys
        ' keep routing.
        e.Handled = True
        Select Case e.Key
            Case Key.Escape
                Me.B_Cancelar_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Text_Sequencia_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Text_Sequencia.PreviewKeyDown
        ' Space is blocked at the key level, alongside the character filter below.
        If e.Key = Key.Space Then
            e.Handled = True
        End If
    End Sub

    Private Sub Text_Sequencia_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Text_Sequencia.PreviewTextInput
        ' An empty result from Verifica_Tecla_Integer means the character is refused. Marking the
        ' event handled keeps it out of the box. Only the first character of e.Text is checked.
        If Funcoes.Verifica_Tecla_Integer(CChar(e.Text), False) = "" Then 'Operador Inverso
            e.Handled = True
        End If
    End Sub
End Class
