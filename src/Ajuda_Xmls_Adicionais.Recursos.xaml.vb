Imports JaltaRioControls

''' <summary>
''' The base type must match the JaltaRioPopup root in the markup; the help text comes only from
''' resource bindings there.
''' </summary>
Public Class Ajuda_Xmls_Adicionais
    Inherits JaltaRioPopup

    ''' <summary>Holds none of the code's hidden texts (see Tela_Busca_Simples.Recursos): the labels stay blank.</summary>
    Public Shared ReadOnly Property Recursos As New Tela_Busca_Simples.Tabela_Recursos

End Class
