' Shows the current movement line's summed final price converted into another currency. The combo
' box offers currencies that have a quote dated today, read through the parent screen's list
' context. Picking one divides the line's price by that quote and notifies bindings of
' Valor_Calculado. The control binds to itself and needs the parent screen from its constructor
' before any property is read. Escape or the back button hides it and returns focus to the parent.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Data.Entity
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class UC_Movimento_Ver_Preco_Outra_Moeda
    Implements INotifyPropertyChanged

#Region "Propriedades"

#Region "Públicas"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub Envia_Propriedade_Alterada(Nome_Propriedade As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Nome_Propriedade))
    End Sub

    Private _Espera As Espera_Circular

    Private _Tela_Pai As ITela_Movimento

    Public ReadOnly Property Tela_Pai As ITela_Movimento
        Get
            Return _Tela_Pai
        End Get
    End Property

    Public ReadOnly Property Lista_Moedas_Disponives As ObservableCollection(Of Movimento_Total_Outra_Moeda)
        Get
            ' FormatDateTime with ShortDate drops the time part, so the filter below matches
            ' quotes dated today regardless of time.
            Dim DataHoje As Date = FormatDateTime(Tela_Pai.Controlador_Movimento.Contexto_Lista.MSSQL_GetDate, DateFormat.ShortDate)

            Dim Tabela_Cotacoes = Tela_Pai.Controlador_Movimento.Contexto_Lista.Set(Of Cotacoes)()
            Dim Tabela_Moedas = Tela_Pai.Controlador_Movimento.Contexto_Lista.Set(Of Moedas)()

            ' Quotes are paired with currencies by matching Ordem_Moeda to Ordem.
            Dim Join = From Cotacoes In Tabela_Cotacoes Join Moedas In Tabela_Moedas On Cotacoes.Ordem_Moeda Equals Moedas.Ordem
            ' Grouping on every selected column collapses identical quote rows, so each currency
            ' appears once per distinct quote value.
            Dim Group = From Lin In [Join] Where Lin.Cotacoes.Data = DataHoje Group By Lin.Moedas.Nome, Lin.Moedas.Simbolo, Lin.Cotacoes.Data, Lin.Cotacoes.Cotacao Into G = Group

            Dim Retorno = From Grupo In [Group] Select New Movimento_Total_Outra_Moeda With {.Valor_Cotacao = Grupo.Cotacao, .Data = Grupo.Data, .Nome = Grupo.Nome, .Simbolo = Grupo.Simbolo}

            ' Each read of this property runs the query again and returns a new collection.
            Return Retorno.ToObservableCollection
        End Get
    End Property

    Private _Valor_Calculado As Double

    ''' <summary>
    ''' The setter raises no change notification, so the selection handler writes the field and
    ''' raises the event itself.
    ''' </summary>
    Public Property Valor_Calculado As Double
        Get
            Return _Valor_Calculado
        End Get
        Set(value As Double)
            _Valor_Calculado = value
        End Set
    End Property

#End Region

#End Region

    Public Sub New(Tela_Pai As ITela_Movimento)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione quaisquer inicializações após a chamada InitializeComponent().

        _Tela_Pai = Tela_Pai

        ' Bindings in the XAML resolve against this control's own properties.
        Me.DataContext = Me
    End Sub

#Region "Botões"

#Region "Voltar"

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        Voltar()
    End Sub

    Private Sub Voltar()

        ' The callback passed here moves focus on through the parent screen.
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                            Tela_Pai.Mover_Foco_Proximo()
                                                        End Sub, False, Nothing)
    End Sub

#End Region

#End Region

#Region "Comportamento do usuário Control"

    Dim Carregamento_Completo As Boolean

    ''' <summary>
    ''' Loaded can fire again when the control is re-added to the visual tree, so the flag limits
    ''' the initial focus to the first load.
    ''' </summary>
    Private Sub UC_Movimento_Ver_Preco_Outra_Tabela_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        If Carregamento_Completo Then Return

        Carregamento_Completo = True

        'Pem o Foco no Campo

        Setar_Foco()
    End Sub

    Private Sub Setar_Foco()

        If Ambiente.Seguranca.Habilita_Corporate Then
            ComboBox_Nova_Moeda.Focus()
        Else
            B_Voltar.Focus()
        End If
    End Sub

#End Region

    Private Sub UC_Movimento_Ver_Preco_Outra_Tabela_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown

        ' Only Escape is consumed; every other key is released back to normal handling.
        e.Handled = True

        Select Case e.Key
            Case Key.Escape
                B_Voltar_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub ComboBox_Nova_Moeda_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBox_Nova_Moeda.SelectionChanged

        _Valor_Calculado = 0

        Dim Item As Movimento_Total_Outra_Moeda = ComboBox_Nova_Moeda.SelectedItem

        If Item Is Nothing Then Return

        ' For example, a final price of 100 and a quote of 5 give 20.
        _Valor_Calculado = Convert.ToDouble(Tela_Pai.Controlador_Movimento.Linha.Preco_Final_Somado) / Item.Valor_Cotacao

        Envia_Propriedade_Alterada("Valor_Calculado")
    End Sub
End Class
