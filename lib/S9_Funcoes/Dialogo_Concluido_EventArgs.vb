''' <summary>The answer of a Dialogo: the button chosen (text and position in the button list) and the object the
''' caller handed to the dialog (Parametros_Adicionais).</summary>
Public Class Dialogo_Concluido_EventArgs
    Inherits EventArgs

    Public Sub New(Botao As String, Indice As Integer, Parametros_Adicionais As Object)
        Me.Botao_Clicado = If(Botao, "")
        Me.Resultado_Dialogo = Indice
        Me.Parametros_Adicionais = Parametros_Adicionais
    End Sub

    ''' <summary>Text of the button chosen ("" when the dialog was closed without a choice).</summary>
    Public ReadOnly Property Botao_Clicado As String

    Public ReadOnly Property Botao_Selecionado As String
        Get
            Return Botao_Clicado
        End Get
    End Property

    Public ReadOnly Property Texto_Clicado As String
        Get
            Return Botao_Clicado
        End Get
    End Property

    Public ReadOnly Property Resultado As String
        Get
            Return Botao_Clicado
        End Get
    End Property

    ''' <summary>Position of the chosen button in the list the dialog was built with; -1 without a choice.</summary>
    Public ReadOnly Property Resultado_Dialogo As Integer

    ''' <summary>True when a button was chosen.</summary>
    Public ReadOnly Property Voltou_Algo As Boolean
        Get
            Return Resultado_Dialogo >= 0
        End Get
    End Property

    Public ReadOnly Property Parametros_Adicionais As Object
End Class
