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

End Class
