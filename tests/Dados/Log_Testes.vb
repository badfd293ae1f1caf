Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports Xunit

Public Class Log_Testes

    <Fact>
    Public Sub Entrada_Leva_Usuario_Filial_E_O_Que_Foi_Feito()
        Dim Usuario_Anterior = Ambiente.Usuario_Atual.Instancia
        Dim Filial_Anterior = Ambiente.Filial_Atual.Instancia
        Try
            Ambiente.Usuario_Atual.Instancia = New Funcionarios With {.Ordem = 7}
            Ambiente.Filial_Atual.Instancia = New Filiais With {.Ordem = 3}

            Dim Entrada = Log.Montar_Entrada("Financeiro", "Centro_Custo", "Incluir_registro", Nothing)

            Assert.Equal(7, Entrada.Ordem_Funcionario)
            Assert.Equal(3, Entrada.Ordem_Filial)
            Assert.Equal({"Financeiro", "Centro_Custo", "Incluir_registro", ""}, {Entrada.Modulo, Entrada.Tela, Entrada.Acao, Entrada.Descricao})
        Finally
            Ambiente.Usuario_Atual.Instancia = Usuario_Anterior
            Ambiente.Filial_Atual.Instancia = Filial_Anterior
        End Try
    End Sub

End Class
