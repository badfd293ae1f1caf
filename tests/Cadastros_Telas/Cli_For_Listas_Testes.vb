Imports JaltaRio_Funcoes
Imports S9_Ambiente.Enumerador
Imports Xunit

Public Class Cli_For_Listas_Testes

    ''' <summary>The register's Tipo box offers every type its next-code menu gives a new register (C, F, R, S, O, U).</summary>
    <Fact>
    Public Sub Tipo_Oferece_Os_Tipos_Do_Proximo_Codigo()
        Dim Codigos = Ex_Enumeradores.Listar(Of Object)(GetType(Tipos_Cliente)).Select(Function(E) CStr(E.Codigo)).ToList()
        Assert.Equal({"C", "F", "O", "R", "S", "U"}, Codigos.OrderBy(Function(C) C))
    End Sub

End Class
