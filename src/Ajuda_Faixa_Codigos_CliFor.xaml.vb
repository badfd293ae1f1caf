Imports JaltaRioControls

''' <summary>
''' Code-range help popup; renaming requires updating the matching x:Class in markup.
''' </summary>
Public Class Ajuda_Faixa_Codigos_CliFor


End Class
