' Exit-side price table change screen that adds the list of available price tables.
Imports S9_Ambiente.Ambiente
Imports S9_Classes.Classe_Movimento_Saida
Imports S9_Classes.Classe_Titulo
Imports S9_Excecao.Excecoes
Imports JaltaRio_Classe_Dados.JaltaRioClasse_Dados

Public Class UC_Movimento_Troca_Tabela_Saida
    Inherits UC_Movimento_Troca_Tabela

    Public Sub New(Tela_Pai As ITela_Movimento)

        MyBase.New(Tela_Pai)

    End Sub

    Public ReadOnly Property Tabelas_Preco_Disponiveis As IList
        Get
            ' DirectCast requires Controlador_Movimento to be a Classe_Movimento_Saida_Tela_Saida;
            ' any other controller throws InvalidCastException.
            Return DirectCast(Controlador_Movimento, S9_Classes.Classe_Movimento_Saida_Tela_Saida).Tabelas_Preco_Disponiveis
        End Get
    End Property

End Class
