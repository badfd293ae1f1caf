Public Class Linha_Tempo_Coluna
    Inherits ItemsControl

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    #End Region

End Class
