''' <summary>Máscaras prontas que o XAML das telas usa por nome ({x:Static Recursos....}).</summary>
Public Class Recursos

    ''' <summary>Vários números inteiros separados por vírgula (ex.: "1,5,12").</summary>
    Public Const TextBox_NUMERICO_COM_VARIOS_NUMEROS_SEPARADOS As String = "Inteiro,Aceita_Separador"

End Class
