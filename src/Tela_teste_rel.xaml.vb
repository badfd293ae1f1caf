''' <summary>
''' Lógica interna para Tela_teste_rel.xaml
''' </summary>
Partial Public Class Tela_teste_rel
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    Public Sub New()

        ' Esta chamada é necessária para o designer.
        InitializeComponent()

    End Sub

End Class

''' <summary>
''' Sample record with three fields filled by the constructor; Campo_macabro_666 stays Nothing
''' unless it is set afterwards.
''' </summary>
Public Class Classe_teste_relatorio
    Property Campo_String As String
    Property Campo_Decimal As Decimal
    Property Campo_boolean As Boolean
    Property Campo_macabro_666 As String

    ''' <summary>
    ''' Copies each argument into the matching property, in declaration order.
    ''' </summary>
    Sub New(teste_str As String,
            teste_dec As Decimal,
            teste_boolean As Boolean)

        Me.Campo_String = teste_str
        Me.Campo_Decimal = teste_dec
        Me.Campo_boolean = teste_boolean

    End Sub
End Class
