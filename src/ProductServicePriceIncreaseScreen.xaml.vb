Imports S9_Funcoes

''' <summary>
''' Asks for a new unit price for the current item. A price below Preco_Minimo is refused;
''' the price confirmed goes to Fechou_Altera_Preco, and the panel closes giving the focus to
''' Objeto_Foco.
''' </summary>
Public Class ProductServicePriceIncreaseScreen

    Public Event Fechou_Altera_Preco(Valor As Decimal)

    ''' <summary>Decimal places of the price field.</summary>
    Public Property Casas_Decimais As Integer
        Get
            Return Campo_Preco.Casas_Decimais
        End Get
        Set(value As Integer)
            Campo_Preco.Casas_Decimais = value
        End Set
    End Property

    ''' <summary>The lowest price accepted (0: any).</summary>
    Public Property Preco_Minimo As Decimal

    ''' <summary>Gets the focus when the panel closes.</summary>
    Public Property Objeto_Foco As Object

    Public Sub New()

        InitializeComponent()

    End Sub

    Private Sub ProductServicePriceIncreaseScreen_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Campo_Preco.Focus()
    End Sub

    Private Sub B_Confirmar_Click() Handles B_Confirmar.Click

        Dim Valor As Decimal = Campo_Preco.Valor
        If Valor < Preco_Minimo Then
            Texto_Aviso.Text = "O preço não pode ser menor que " & Preco_Minimo.ToString("N" & Casas_Decimais) & "."
            Texto_Aviso.Visibility = Visibility.Visible
            Campo_Preco.Focus()
            Exit Sub
        End If

        RaiseEvent Fechou_Altera_Preco(Valor)
        Fechar()

    End Sub

    Private Sub Fechar() Handles B_Voltar.Click
        Modulo_Animacoes.Ocultar_Tela(Me, Foco:=Objeto_Foco)
    End Sub

    Private Sub ProductServicePriceIncreaseScreen_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.Key
            Case Key.F2
                e.Handled = True
                B_Confirmar_Click()
            Case Key.Escape
                e.Handled = True
                Fechar()
        End Select
    End Sub

End Class
