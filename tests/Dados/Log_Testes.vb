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

    <Fact>
    Public Sub Escrever_Sem_Banco_Nao_Interrompe_Quem_Registra()
        Dim Conexao_Anterior = Ambiente.Banco_Dados.Conexao_Shop9
        Try
            Ambiente.Banco_Dados.Conexao_Shop9 = ""
            Log.Escrever([Enum].Modulo.Financeiro, [Enum].Telas.Centro_Custo, [Enum].Acao_BASICO.Excluir_registro, "teste")
        Finally
            Ambiente.Banco_Dados.Conexao_Shop9 = Conexao_Anterior
        End Try
    End Sub

End Class
