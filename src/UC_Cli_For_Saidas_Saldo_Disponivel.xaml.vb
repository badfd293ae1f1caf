''' <summary>
''' Popup that shows two decimal amounts, a used value and an available value. They are passed to
''' its constructor and exposed through read-only properties. The constructor stores them, then sets
''' DataContext to the control itself, so data bindings resolve against those properties. The
''' amounts stay fixed after construction.
''' </summary>
Public Class UC_Cli_For_Saidas_Saldo_Disponivel
    Inherits JaltaRioControls.JaltaRioPopup
#Region "Atributos"
    Private _Valor_Utilizado As Decimal
    Private _Valor_Disponivel As Decimal
#End Region
#Region "Construtores"
    Public Sub New(Valor_Utilizado As Decimal, Valor_Disponivel As Decimal)

        ' This call is required by the designer.
        InitializeComponent()
        _Valor_Utilizado = Valor_Utilizado
        _Valor_Disponivel = Valor_Disponivel
        ' Add any initialization after the InitializeComponent() call.
        Me.DataContext = Me
    End Sub
#End Region
#Region "Propriedades"
    Public ReadOnly Property Valor_Utilizado As Decimal
        Get
            Return _Valor_Utilizado
        End Get
    End Property
    Public ReadOnly Property Valor_Disponivel As Decimal
        Get
            Return _Valor_Disponivel
        End Get
    End Property
#End Region
End Class
