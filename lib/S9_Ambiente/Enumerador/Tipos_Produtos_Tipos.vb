Namespace Enumerador

    ''' <summary>
    ''' The product groupings a product filter may name (the mailing selection's product kinds): class, family, group,
    ''' subclass or one of the three free searches of the product register. Nenhum: none chosen.
    ''' </summary>
    Public Enum Tipos_Produtos_Tipos
        Nenhum = 0
        Classes = 1
        Familias = 2
        Grupos = 3
        Subclasses = 4
        Pesquisa_1 = 5
        Pesquisa_2 = 6
        Pesquisa_3 = 7
    End Enum

End Namespace
