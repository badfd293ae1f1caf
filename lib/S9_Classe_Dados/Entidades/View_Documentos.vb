Imports System.ComponentModel.DataAnnotations.Schema

''' <summary>
''' Row of the table View_Documentos: a stored document (the columns are those of Documentos).
''' </summary>
Public Class View_Documentos
    Inherits Documentos

    Private _Data_Alterar As Date?
    ''' <summary>The new date typed on the documents maintenance for the selected documents (not stored).</summary>
    <NotMapped>
    Public Property Data_Alterar As Date?
        Get
            Return _Data_Alterar
        End Get
        Set(value As Date?)
            SetProperty(_Data_Alterar, value)
        End Set
    End Property
End Class
