Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure

''' <summary>
''' Gives Entity Framework the server version, so that models are built without reaching a server.
''' </summary>
Public Class Versao_Fixa
    Implements IManifestTokenResolver

    Private Shared _Registrado As Boolean

    Public Function ResolveManifestToken(connection As Common.DbConnection) As String Implements IManifestTokenResolver.ResolveManifestToken
        Return "2008"
    End Function

    ''' <summary>Must run before the first context is used in the test run.</summary>
    Public Shared Sub Registrar()
        If _Registrado Then Exit Sub
        _Registrado = True
        AddHandler DbConfiguration.Loaded, Sub(s, e) e.ReplaceService(Of IManifestTokenResolver)(Function(Servico, Chave) New Versao_Fixa)
    End Sub

End Class
