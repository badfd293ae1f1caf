''' <summary>
''' The running environment: who is logged in, which branch, cash register and computer, the
''' database connection, the edition switches and the settings read at start. The start fills it
''' before the first screen is built; every screen and data class reads it.
''' </summary>
Partial Public Module Ambiente

End Module
