Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Sistema_Escritorio_Layout_Impressao_Testes

    <Fact>
    Public Sub Margem_Recusada_Em_Valida_Continuar_Volta_Ao_Valor_Anterior()
        Dim Controlador As New Classe_Layout_Impressao
        Controlador.Linha = New Layout_Impressao With {.Margem_Superior = 5}
        Dim Avisadas As New List(Of String)
        AddHandler Controlador.Campo_Linha_PropertyChanged, Sub(s, e) Avisadas.Add(e.PropertyName)
        AddHandler Controlador.Valida_Continuar,
            Sub(Tipo As Classe_Layout_Impressao.Tipo_Margem, Anterior As Integer, Novo As Integer, ByRef Cancelar As Boolean)
                Assert.Equal(Classe_Layout_Impressao.Tipo_Margem.Margem_Superior, Tipo)
                Cancelar = Novo > 20
            End Sub

        Controlador.Linha.Margem_Superior = 30
        Assert.Equal(5D, Controlador.Linha.Margem_Superior)
        Assert.Empty(Avisadas)

        Controlador.Linha.Margem_Superior = 10
        Assert.Equal(10D, Controlador.Linha.Margem_Superior)
        Assert.Equal({"Margem_Superior"}, Avisadas)
    End Sub

End Class
