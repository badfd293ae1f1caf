Imports System.Threading.Tasks
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Movimento.Telas
Imports S9_Classe_Dados

''' <summary>
''' The complementary NF-e of a note already authorised: a movement of finality 2 (Finalidade) that refers to the
''' movement of the origin note (Ordem_Movimento_Referenciado), with a copy of the origin's items whose prices and
''' taxes start at zero, for the user to fill with the values being complemented. It is written, searched and deleted
''' like any movement, and sent through its Controlador_Movimento_NFe.
''' </summary>
Public Class Classe_Movimento_NFe_Complementar
    Inherits Classe_Movimento(Of Movimento_Item_Entrada, Classe_Movimento_Item(Of Movimento_Item_Entrada))

    ''' <summary>finNFe 2: complementary NF-e.</summary>
    Public Const Finalidade_Complementar As String = "2"

    Private ReadOnly _Tipo_Operacao As Tipos_Operacao
    Private _Movimento_Origem As Classe_Movimento
    Private _Lista_Notas_Complementares As New List(Of Movimento_Nota_Complementar)

    ''' <summary>A complementary note of the origin's kind (an exit's or an entry's note).</summary>
    Public Sub New(Tipo_Operacao As Tipos_Operacao)
        MyBase.New(If(Tipo_Operacao = Tipos_Operacao.Entrada, Telas_Movimento.Entrada, Telas_Movimento.Saida), New Classe_Movimento_Item(Of Movimento_Item_Entrada))
        _Tipo_Operacao = If(Tipo_Operacao = Tipos_Operacao.Entrada, Tipos_Operacao.Entrada, Tipos_Operacao.Saida)
    End Sub

    Public Overrides ReadOnly Property Entrada_Saida_Enum As Tipos_Operacao
        Get
            Return _Tipo_Operacao
        End Get
    End Property

    ''' <summary>The movement whose note this one complements.</summary>
    Public ReadOnly Property Movimento_Origem As Classe_Movimento
        Get
            Return _Movimento_Origem
        End Get
    End Property

    ''' <summary>One complementary note of the origin, as the search lists it.</summary>
    Public Class Movimento_Nota_Complementar
        Public Property Ordem As Integer
        Public Property Sequencia As Integer
        Public Property Data As Date
        Public Property Valor As Decimal
        Public Property Status_Nota As String
    End Class

    ''' <summary>The complementary notes found by the last search (Pesquisar).</summary>
    Public Property Lista_Notas_Complementares As List(Of Movimento_Nota_Complementar)
        Get
            Return _Lista_Notas_Complementares
        End Get
        Set(value As List(Of Movimento_Nota_Complementar))
            _Lista_Notas_Complementares = value
            Envia_Propriedade_Alterada("Lista_Notas_Complementares")
        End Set
    End Property

    ''' <summary>What the writing of the note gave: Ok, or the reason it failed (Retorno).</summary>
    Public Class Resultado_Gravacao
        Public Property Ok As Boolean
        Public Property Retorno As String = ""
    End Class

    ''' <summary>
    ''' Fills the new note from the origin movement: its customer or supplier, branch, operation (the note's nature of
    ''' operation) and its kind, model, the reference to it and finality 2, and a copy of each of its items with prices,
    ''' discounts and tax values at zero (the percentages, codes and CFOP stay).
    ''' </summary>
    Public Sub Iniciar_Movimentacao_Nota_Complementar(Origem As Classe_Movimento)
        If Origem Is Nothing OrElse Origem.Linha Is Nothing OrElse Origem.Linha.Ordem = 0 Then
            Throw New InvalidOperationException("Encontre a movimentação da nota a complementar.")
        End If
        _Movimento_Origem = Origem
        If Linha Is Nothing Then Nova_Linha()
        With Linha
            .Ordem_Movimento_Referenciado = Origem.Linha.Ordem
            .Finalidade = Finalidade_Complementar
            .Ordem_Cli_For = Origem.Linha.Ordem_Cli_For
            .Ordem_Filial = Origem.Linha.Ordem_Filial
            .Entrada_Saida = Origem.Linha.Entrada_Saida
            .Modelo_Nota = Origem.Linha.Modelo_Nota
            .Natureza_Movimento = Origem.Linha.Natureza_Movimento
            .CRT = Origem.Linha.CRT
        End With
        Controlador_Operacoes.Linha = Origem.Controlador_Operacoes.Linha
        Controlador_Itens.Inicia_Lista_Editavel()
        For Each Item In Origem.Controlador_Itens.Lista_Sem_Excluidos
            Dim Novo = Copia_Item(Item)
            Novo.Preco_Unitario = 0
            Novo.Desconto_Percentual = 0
            With Novo.Linha_Banco_Dados
                .Desconto_Valor = 0
                .Frete_Valor = 0
                .Despesa_Acessoria = 0
                .ICMS_Normal_Base = 0
                .ICMS_Normal_Valor = 0
                .ICMS_Simples_Base = 0
                .ICMS_Simples_Valor = 0
                .ICMS_Diferido_Base = 0
                .ICMS_Diferido_Valor_Operacao = 0
                .ICMS_Diferido_Valor_Diferimento = 0
                .ICMS_Diferido_Normal_Valor = 0
                .IPI_Valor_Devolvido = 0
                .Estoque_Efetivado = 0
            End With
            Controlador_Itens.Lista_Adiciona_Linha(Novo)
        Next
        Calcula_Campos_Totalizadores(Nothing)
        Movimento_Alterado = False
    End Sub

    ''' <summary>Writes the note through the writer given; a failure comes back in the result, not as an exception.</summary>
    Public Overloads Function Gravar(DAL As Movimento_NFe_Complementar_DAL) As Resultado_Gravacao
        Try
            DAL.Gravar(Me)
            Return New Resultado_Gravacao With {.Ok = True}
        Catch ex As Exception
            Return New Resultado_Gravacao With {.Ok = False, .Retorno = ex.Message}
        End Try
    End Function

    ''' <summary>
    ''' Checks that the note may be sent: written with no change pending, complementing some value, and not yet
    ''' authorised. Throws with the reason otherwise.
    ''' </summary>
    Public Sub Validar_Enviar_Nota_Complementar()
        If Linha Is Nothing OrElse Linha_Nova OrElse Linha.Ordem = 0 Then Throw New InvalidOperationException("Grave a nota complementar antes de enviá-la.")
        If Movimento_Alterado Then Throw New InvalidOperationException("Grave as alterações da nota complementar antes de enviá-la.")
        If Linha.Ordem_Movimento_Referenciado = 0 Then Throw New InvalidOperationException("A nota complementar não tem a nota de origem.")
        Dim Itens = Controlador_Itens.Lista_Sem_Excluidos
        If Itens.Count = 0 Then Throw New InvalidOperationException("A nota complementar não tem itens.")
        If Not Itens.Any(Function(I) I.Preco_Total_Com_Desconto <> 0 OrElse I.Linha_Banco_Dados.ICMS_Normal_Valor <> 0 OrElse
                                     I.Linha_Banco_Dados.ICMS_Simples_Valor <> 0 OrElse I.Linha_Banco_Dados.IPI_Valor_Devolvido <> 0 OrElse
                                     I.Linha_Banco_Dados.Frete_Valor <> 0 OrElse I.Linha_Banco_Dados.Despesa_Acessoria <> 0) Then
            Throw New InvalidOperationException("Informe o valor ou o imposto a complementar.")
        End If
        If Controlador_Movimento_NFe.Acha1(Linha.Ordem, S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFe) AndAlso
           Not String.IsNullOrEmpty(Controlador_Movimento_NFe.Linha.Protocolo_Autorizacao) Then
            Throw New InvalidOperationException("A nota complementar já foi autorizada.")
        End If
    End Sub

    ''' <summary>Searches the complementary notes of the origin movement, newest first, into Lista_Notas_Complementares.</summary>
    Public Overloads Function Pesquisar(Ordem_Movimento_Origem As Integer) As Task
        Return Task.Run(Sub()
                            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                                Lista_Notas_Complementares = Contexto.Set(Of Movimento)().
                                    Where(Function(M) M.Ordem_Movimento_Referenciado = Ordem_Movimento_Origem AndAlso M.Finalidade = Finalidade_Complementar).
                                    OrderByDescending(Function(M) M.Ordem).
                                    Select(Function(M) New Movimento_Nota_Complementar With {.Ordem = M.Ordem, .Sequencia = M.Sequencia, .Data = M.Data,
                                                                                            .Valor = M.Preco_Final_Somado, .Status_Nota = M.Status_Nota}).ToList()
                            End Using
                        End Sub)
    End Function

End Class
