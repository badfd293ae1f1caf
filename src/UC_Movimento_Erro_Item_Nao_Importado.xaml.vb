' A user control that lists the movement items that failed to import, each next to the exception
' that stopped it. The constructor copies every key/exception pair of the dictionary into an
' observable collection and then makes the control its own DataContext, so the XAML binds to
' Lista_Itens_Nao_Importados. Exibir is the shared entry point: it builds the control, sets the
' header text and the focus target, and animates it into the host grids. Closing with B_Ok or
' Escape runs the same hide animation and then hands focus back to Retorno_Foco, if one was set.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classes
Imports S9_Funcoes

Public Class UC_Movimento_Erro_Item_Nao_Importado
#Region "Campos / Objetos"
    Private _Retorno_Foco As Control
    Property Retorno_Foco As Control
        Get
            Return _Retorno_Foco
        End Get
        Set(ByVal Value As Control)
            _Retorno_Foco = Value
        End Set
    End Property

    Private _Lista_Itens_Nao_Importados As New ObservableCollection(Of Item_Nao_Importado)
#End Region

#Region "Construtores"
    Public Sub New(ByVal Dicionario_Itens As Dictionary(Of Movimento_Item, Exception), Optional ByVal Retorno_Foco As Control = Nothing)
        ' Esta chamada é requerida pelo designer.
        Me.InitializeComponent()

        'Alimenta lista de itens não importados
        For Each Item As Movimento_Item In Dicionario_Itens.Keys
            ' Rows follow the key enumeration order of the dictionary, and each exception is
            ' looked up by its own key. An empty dictionary gives an empty list, and a Nothing
            ' dictionary fails when Keys is read.
            Me._Lista_Itens_Nao_Importados.Add(New Item_Nao_Importado(Item, Dicionario_Itens(Item)))
        Next

        ' Nothing is allowed here, because both close handlers test for it before focusing.
        Me.Retorno_Foco = Retorno_Foco

        ' Novo DataContext
        Me.DataContext = Me

    End Sub

#End Region

#Region "Métodos auxiliares"
    ReadOnly Property Lista_Itens_Nao_Importados As ObservableCollection(Of Item_Nao_Importado)
        Get
            Return Me._Lista_Itens_Nao_Importados
        End Get
    End Property

    Public Shared Sub Exibir(ByVal Dicionario As Dictionary(Of Movimento_Item, Exception),
                             ByVal Tela_Raiz As Grid, ByVal Tela_Em_Si As Grid, Optional ByVal Texto_Cabecalho As String = "Itens não importados",
                             Optional Retorno_Foco As Control = Nothing)

        ' The constructor is called without a focus target, and the next line sets it through the
        ' property, which has the same effect.
        Dim Tela As New UC_Movimento_Erro_Item_Nao_Importado(Dicionario)
        Tela.Retorno_Foco = Retorno_Foco
        ' Tela.Texto_Cabecalho is the header element of the new control, and the parameter with
        ' the same name is the string written into it.
        Tela.Texto_Cabecalho.Text = Texto_Cabecalho

        ' B_Ok gets focus in the opacity callback, so key presses bubble to this control's KeyDown
        ' handler, where Escape can close it.
        Call Modulo_Animacoes.Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si, True, 300, 0, callback_opacidade:=Sub() Tela.B_Ok.Focus())

    End Sub

#End Region

#Region "Eventos"
    '
    Private Sub B_Ok_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Ok.Click

        ' After the hide animation the callback returns focus to Retorno_Foco. When none was
        ' given, focus is left as it is.
        Call Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                                  If Me._Retorno_Foco IsNot Nothing Then Me._Retorno_Foco.Focus()
                                                              End Sub, False, Nothing)

    End Sub
    '
    Private Sub UC_Movimento_Erro_Item_Nao_Importado_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) _
    Handles Me.KeyDown
        ' Only Escape is handled here, and every other key passes through untouched.
        If e.Key = Input.Key.Escape Then
            Call Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                                      If Me._Retorno_Foco IsNot Nothing Then Me._Retorno_Foco.Focus()
                                                                  End Sub, False, Nothing)
        End If
    End Sub


#End Region

#Region "Funções"

#End Region

#Region "Classes"
    ''' <summary>
    ''' Pairs one Movimento_Item with the exception raised for it. Each setter raises
    ''' PropertyChanged, so a bound row refreshes whenever either value is reassigned.
    ''' </summary>
    Public Class Item_Nao_Importado
        Implements System.ComponentModel.INotifyPropertyChanged

#Region "Construtores"
        Public Sub New(ByVal Item As Movimento_Item, ByVal Erro As Exception)
            Me.Item = Item
            Me.Erro = Erro
        End Sub
#End Region

#Region "Propriedades"

        Private _Item As Movimento_Item
        Public Property Item As Movimento_Item
            Get
                Return Me._Item
            End Get
            Set(ByVal Value As Movimento_Item)
                Me._Item = Value
                ' The name passed in the event arguments must match the property name, or the
                ' bindings will not refresh.
                RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Item"))
            End Set
        End Property

        Private _Erro As Exception
        Public Property Erro As Exception
            Get
                Return Me._Erro
            End Get
            Set(ByVal Value As Exception)
                Me._Erro = Value
                RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Erro"))
            End Set
        End Property
#End Region
        Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

#Region "Métodos auxiliares"

#End Region

#Region "Eventos"

#End Region

#Region "Funções"

#End Region

#Region "Enumeradores"

#End Region

    End Class
#End Region

End Class
