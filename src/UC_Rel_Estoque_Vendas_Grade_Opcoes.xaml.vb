' Declares the class with no members, importing imaging and TXTextControl namespaces.
Imports System.Drawing.Imaging
Imports TXTextControl

Public Class UC_Rel_Estoque_Vendas_Grade_Opcoes
    
End Class
