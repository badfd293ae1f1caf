Namespace Enumerador

    ' The screens whose permissions are read under a name (the name of the enumerator) when a screen that opens them
    ' has none of its own: the code is the screen's class name.
    Public Enum Tela_Nome_Tela_Permissao
        <Enumerador("Tela_ProdServ", "Tela_ProdServ")> Tela_ProdServ = 1
    End Enum

End Namespace
