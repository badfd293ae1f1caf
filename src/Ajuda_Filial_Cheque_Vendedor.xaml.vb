''' <summary>
''' Declares the class without any members, so its body holds no fields, properties or procedures.
''' </summary>
Public Class Ajuda_Filial_Cheque_Vendedor
End Class
