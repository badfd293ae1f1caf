''' <summary>
''' The import of a table of approximate tax burdens (the import panel UC_ProdServ_Importar_Carga_Tributaria):
''' InsertAsync keeps the rates of the file (Classe_Carga_Tributaria.Importar_Arquivo) away from the screen's thread;
''' the result holds how many were read, or the error (Ex).
''' </summary>
Public Class ArquivoCargaTributaria

    Public Property Qtde As Integer
    Public Property Ex As Exception

    Public Shared Async Function InsertAsync(Caminho As String) As Task(Of ArquivoCargaTributaria)
        Dim Retorno As New ArquivoCargaTributaria
        Try
            Retorno.Qtde = Await Task.Run(Function() S9_Classes.Classe_Carga_Tributaria.Importar_Arquivo(Caminho))
        Catch ex As Exception
            Retorno.Ex = ex
        End Try
        Return Retorno
    End Function

End Class
