Imports System.Runtime.CompilerServices
Imports System.Threading.Tasks
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes

''' <summary>
''' The e-mail of the accounts of a "my list" screen: the slips of the accounts chosen (all of one customer) are made
''' and the e-mail screen opens to send them to that customer.
''' </summary>
Public Module Minha_Lista_Email_Contas

    <Extension>
    Public Async Function Gerar_Email_Contas(Of Entidade As {Class, New}, Entidade_Edicao, Classe_Controlador_Busca As S9Classe_Dados(Of Entidade))(
            Controlador As Classe_Minha_Lista(Of Entidade, Entidade_Edicao, Classe_Controlador_Busca), Tela_Em_Si As Grid) As Task
        Dim Tela_Raiz = TryCast(Tela_Em_Si.Parent, Grid)
        Dim Contas = Controlador.Lista_Selecionados.OfType(Of IFinanceiro_Contas)().ToList()
        If Contas.Count = 0 OrElse Contas.Select(Function(C) C.Ordem_Cli_For).Distinct().Count() > 1 Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione as contas de um cliente para enviar por e-mail.")
            Exit Function
        End If

        Dim Espera = New Espera_Circular
        Modulo_Animacoes.Exibir_Tela(Espera, Tela_Raiz, Tela_Em_Si, True, 50)
        Dim Gerador As New Classe_Gera_Boletos
        Dim Cliente As Cli_For = Nothing
        Try
            Dim Ordem_Cliente = Contas(0).Ordem_Cli_For
            Await Task.Run(Sub()
                               Gerador.Gerar_Boletos(Contas.Select(Function(C) C.Ordem), Tela_De_Origem.Manutencao_Contas)
                               Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                                   Cliente = Contexto.Set(Of Cli_For)().Where(Function(P) P.Ordem = Ordem_Cliente).FirstOrDefault()
                               End Using
                           End Sub)
        Catch ex As Exception
            Modulo_Animacoes.Ocultar_Tela(Espera, 50, 0, True, Sub() Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message))
            Exit Function
        End Try
        Modulo_Animacoes.Ocultar_Tela(Espera, 50)

        If Cliente Is Nothing OrElse Gerador.Boletos.Lista_Boletos.Count = 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Nenhum boleto foi gerado para as contas selecionadas.")
            Exit Function
        End If
        Dim Envio As New Classe_Envio_Email_Boleto(Cliente, Gerador.Boletos.Lista_Boletos)
        Dim Tela_Email As New UC_Enviar_Email(Of Classe_Envio_Email_Boleto)(Tela_Raiz, Tela_Em_Si, Envio, "", Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing)
        Modulo_Animacoes.Exibir_Tela(Tela_Email, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Function

End Module
