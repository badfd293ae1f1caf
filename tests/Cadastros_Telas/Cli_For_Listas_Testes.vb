Imports JaltaRio_Funcoes
Imports S9_Ambiente.Enumerador
Imports Xunit

Public Class Cli_For_Listas_Testes

    ''' <summary>
    ''' The register's Física/Jurídica box lists Fisica_Juridica_Cliente as its Tipo_Enum reads it: the codes its choice
    ''' handler compares (F, J, and E for a foreigner, whose state becomes Exterior).
    ''' </summary>
    <Fact>
    Public Sub Fisica_Juridica_Oferece_Os_Codigos_Do_Cadastro()
        Dim Codigos = Ex_Enumeradores.Listar(Of Object)(GetType(Fisica_Juridica_Cliente)).Select(Function(E) CStr(E.Codigo)).Distinct().ToList()
        Assert.Equal({"F", "J", "E"}, Codigos)
    End Sub

End Class
