Namespace ISCComboBox

    ''' <summary>O JaltaRioComboBox com o nome que alguns estilos das telas usam como alvo.</summary>
    Public Class ISCComboBox
        Inherits JaltaRioComboBox
    End Class

End Namespace
