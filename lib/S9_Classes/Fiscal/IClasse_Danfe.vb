Imports S9_Ambiente.Enumerador.Movimento

''' <summary>
''' Shows (or prints) the DANFE of notes: those of the movements Ordens_Movimento, or the controller's current or
''' selected note when none is given.
''' </summary>
Public Interface IClasse_Danfe

    Sub Abrir_Danfe(Controlador As Classe_Movimento_NFe, Identificacao As Identificacao_Documento,
                    Optional Ordens_Movimento As IEnumerable(Of Integer) = Nothing, Optional Imprimir_Direto As Boolean = False)

End Interface
