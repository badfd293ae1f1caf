''' <summary>
''' An entry of a permission list as the permission screens show it: a header (the name of a group of permissions)
''' or a permission, named by its ID.
''' </summary>
Public Class Permissao
    Public Property ID As String
    Public Property Cabecalho As Boolean
End Class
