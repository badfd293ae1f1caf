Imports System.Threading.Tasks
Imports S9_Classe_Dados

''' <summary>
''' The cost sharing by person of the sale whose note the receipt without movement sends: with the sharing on, the user
''' chooses among the cost centres registered the one the accounts of the sale's customer take; Funcao_Geral holds the
''' choice until it is written into them.
''' </summary>
Public Class Rateio_por_Pessoa_Tela_Recebimento_Avulso

    Private ReadOnly _Controlador_Movimento As Classe_Movimento

    Public Sub New(Controlador_Movimento As Classe_Movimento)
        _Controlador_Movimento = Controlador_Movimento
    End Sub

    ''' <summary>
    ''' Asks the cost centre (Obrigatorio: one must be chosen; otherwise "Nenhum" leaves the accounts as they are).
    ''' Nothing is asked when the sharing is off or no cost centre is registered.
    ''' </summary>
    Public Function Funcao_Rateio_Por_Pessoa_Dialog(Tipo As Funcao_Rateio.Enum_Tipo_Rateio, Obrigatorio As Boolean) As Task
        If Not Funcao_Rateio.Funcao_Ativa(Tipo) Then Return Task.CompletedTask
        Dim Centros As List(Of Centro_Custo)
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, S9_Ambiente.Ambiente.Banco_Dados.Caminho_ArqID)
            Centros = Contexto.Set(Of Centro_Custo)().AsNoTracking().OrderBy(Function(C) C.Nome).ToList()
        End Using
        If Centros.Count = 0 Then Return Task.CompletedTask
        Dim Botoes = Centros.Select(Function(C) C.Nome).ToList()
        If Not Obrigatorio Then Botoes.Add("Nenhum")
        Dim Cliente = _Controlador_Movimento.Controlador_Cli_For.Linha
        Dim Escolha = S9_Funcoes.Dialogo_Modal.Mostrar("Rateio por pessoa", "Centro de custo das contas de " & If(Cliente Is Nothing, "", Cliente.Nome) & ":",
                                                       Nothing, Botoes.ToArray(), Nothing, False, Botoes(0))
        Dim Centro = Centros.FirstOrDefault(Function(C) C.Nome = Escolha)
        Funcao_Geral.Escolheu_Centro_Custo(_Controlador_Movimento, If(Centro Is Nothing, 0, Centro.Ordem))
        Return Task.CompletedTask
    End Function

End Class
