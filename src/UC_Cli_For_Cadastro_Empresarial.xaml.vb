''' <summary>
''' Declares an empty public class with no fields, methods or events.
''' </summary>
Public Class UC_Cli_For_Cadastro_Empresarial

End Class
