Imports S9_Classes
Imports Xunit

Public Class Filial_Testes

    <Fact>
    Public Sub Acesso_a_filial_segue_inativa_superusuario_restricao_e_permissao()
        ' Filial_Inativa, Superusuario, Todas_Filiais, Restrita, Permitida
        Assert.False(Classe_Filial.Acesso_Permitido(True, True, True, False, True))
        Assert.True(Classe_Filial.Acesso_Permitido(False, True, False, True, False))
        Assert.False(Classe_Filial.Acesso_Permitido(False, False, True, True, True))
        Assert.True(Classe_Filial.Acesso_Permitido(False, False, True, False, False))
        Assert.True(Classe_Filial.Acesso_Permitido(False, False, False, False, True))
        Assert.False(Classe_Filial.Acesso_Permitido(False, False, False, False, False))
    End Sub

    ''' <summary>The register's code box: a code no branch has, typed over a loaded one, is a new branch under it.</summary>
    <Fact>
    Public Sub Codigo_livre_digitado_sobre_a_filial_carregada_vira_nova_filial()
        Dim Linhas As New Dictionary(Of String, IEnumerable) From {{"Filiais", {New S9_Classe_Dados.Filiais With {.Ordem = 2, .Codigo = "2", .Nome = "Filial Dois"}}}}
        Consultas_Traduzidas_Testes.Servidor(Sub()
                                                 Dim Controlador As New Classe_Filial
                                                 Assert.True(Controlador.Acha1(2, False))
                                                 Controlador.Linha.Codigo = "9"
                                                 Linhas.Clear() ' no branch has 9
                                                 Assert.False(Controlador.Acha1(9, False))
                                                 Assert.Equal({"0", "9"}, {CStr(Controlador.Linha.Ordem), Controlador.Linha.Codigo})
                                             End Sub, Linhas)
    End Sub

End Class
