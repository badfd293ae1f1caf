''' <summary>
''' Row of the table View_Documentos: a stored document (the columns are those of Documentos).
''' </summary>
Public Class View_Documentos
    Inherits Documentos

    Private _Data_Alterar As Date?
    ''' <summary>The date by which the document is to be changed (set by the documents maintenance): once past, it is expired.</summary>
    Public Property Data_Alterar As Date?
        Get
            Return _Data_Alterar
        End Get
        Set(value As Date?)
            SetProperty(_Data_Alterar, value)
        End Set
    End Property
End Class
