Public Class Btn_Esc_Sair_91LP
    Inherits JaltaRioButton

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    #End Region

End Class
