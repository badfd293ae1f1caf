''' <summary>Campo com máscara posicional (CPF, CNPJ, CEP ...); devolve o texto já na máscara.</summary>
Public Class JaltaRioTextBoxMascarado
    Inherits JaltaRioTextBox

    ''' <summary>O texto digitado posto na máscara do campo (vazio quando nada foi digitado).</summary>
    Public ReadOnly Property Retorna_Texto_Formatado As String
        Get
            Return Regras_Mascara.Aplicar(Mascara, Text)
        End Get
    End Property

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    #End Region

End Class
