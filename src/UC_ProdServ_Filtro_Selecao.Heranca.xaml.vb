' Generic form of the selection filter control, limiting its controller to classes implementing
' IClasse_Base_Filtro_Prod_Serv.
Imports System.Windows
Imports S9_Classes

Public Class UC_ProdServ_Filtro_Selecao(Of Tipo_Controlador As {Class, IClasse_Base_Filtro_Prod_Serv})
    Inherits UC_ProdServ_Filtro_Selecao

End Class
