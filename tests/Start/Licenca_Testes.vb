Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Licenca_Testes

    ''' <summary>
    ''' The program's start, in its own check order, stops at the serial number when the licence server refuses it:
    ''' the serial screen is offered, and no later check (release code, edition, expiry, branch release, active users)
    ''' runs.
    ''' </summary>
    <Fact>
    Public Sub Inicio_Para_Quando_O_Servidor_De_Licencas_Recusa()
        Dim Controlador As New Classe_Geral
        Controlador.Linha = New Geral With {.Ordem = 1, .Nome_Empresa = "Empresa", .Cod_Empresa = "001",
                                            .Numero_Serie_Completo = "ABC123DEF4561234", .Codigo_Liberacao = "XYZ",
                                            .Codigo_Liberacao_Fiscal = "XYZ", .Corporate = True, .Corporate_Plus = True,
                                            .Data_Validade_Corporate = Date.Today.AddDays(5), .Usuarios = 1}
        Dim Abertas As New List(Of String)

        Dim Liberado = S9_Inicio.Ordem_Verificacao_Licenca.Verificar(Controlador, False,
            Sub() Abertas.Add("Série"), Sub() Abertas.Add("Liberação"), Sub(Dias) Abertas.Add("Aviso"),
            Function()
                Abertas.Add("Filiais")
                Return True
            End Function,
            New Classe_Usuarios_Ativos(Classe_Usuarios_Ativos.Tipos_Sistema.Retaguarda),
            Sub() Abertas.Add("Usuários"))

        Assert.False(Liberado)
        Assert.Equal({"Série"}, Abertas)
    End Sub

    ''' <summary>The seat check takes the users from a confirmed licence's data: an unconfirmed one, or none given, lets no one in (0 does not pass).</summary>
    <Fact>
    Public Sub Usuarios_Da_Licenca_Nao_Confirmada_Ou_Zero_Nao_Passam()
        Dim Controlador As New Classe_Geral With {.Linha = New Geral With {.Ordem = 1, .Numero_Serie_Completo = "ABC123DEF4561234", .Codigo_Liberacao = "XYZ", .Usuarios = 5}}
        Dim Lista_Mostrada = False
        Dim Usuarios As New Classe_Usuarios_Ativos(Classe_Usuarios_Ativos.Tipos_Sistema.Retaguarda)

        Assert.False(S9_Inicio.Ordem_Verificacao_Licenca.Verificar_Usuarios(Controlador, False, Usuarios, Sub() Lista_Mostrada = True))
        Controlador.Linha.Usuarios = 0
        Assert.False(S9_Inicio.Ordem_Verificacao_Licenca.Verificar_Usuarios(Controlador, False, Usuarios, Sub() Lista_Mostrada = True))
        Assert.False(Lista_Mostrada)
    End Sub

End Class
