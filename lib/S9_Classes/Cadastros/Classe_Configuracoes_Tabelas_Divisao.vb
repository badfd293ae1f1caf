Imports System.Windows.Threading
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The payment plan of a price table (View_Configuracoes_Tabelas_Divisao rows of Ordem_Configuracao_Tabela): Lista holds
''' its installments (number, interval type and count, share of the total), Linha is the installment being typed.
''' Installments added to or removed from Lista are written with the table (Gravar_Lista).
''' </summary>
Public Class Classe_Configuracoes_Tabelas_Divisao
    Inherits S9Classe_Dados(Of View_Configuracoes_Tabelas_Divisao)

    Private Const Vencimento_Fixo As String = "V"

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Inicia_Lista_Editavel()
    End Sub

    ''' <summary>The price table whose plan is edited.</summary>
    Public Property Ordem_Configuracao_Tabela As Integer

    ''' <summary>Whether the interval type of the installment may be chosen (the screen binds its field to it).</summary>
    Public Property Permitir_Selecionar_Tipo_Intervalo As Boolean = True

    ''' <summary>Lists the installments of the table, by number, and starts the installment to be typed.</summary>
    Public Overloads Sub Pesquisar(Ordem_Tabela As Integer)
        Ordem_Configuracao_Tabela = Ordem_Tabela
        Contexto_Lista = Nothing
        Inicia_Lista_Editavel()
        For Each Parcela In Contexto_Lista.Set(Of View_Configuracoes_Tabelas_Divisao)().Where(Function(D) D.Ordem_Configuracao_Tabela = Ordem_Tabela).OrderBy(Function(D) D.Numero_Parcela).ToList()
            Lista.Add(Parcela)
        Next
        Envia_Propriedade_Alterada("Lista_Tem_Registros")
        Nova_Linha(Ordem_Tabela)
    End Sub

    ''' <summary>Starts a new installment of the table, numbered after the last one.</summary>
    Public Overloads Sub Nova_Linha(Ordem_Tabela As Integer)
        Ordem_Configuracao_Tabela = Ordem_Tabela
        Linha = New View_Configuracoes_Tabelas_Divisao With {.Ordem_Configuracao_Tabela = Ordem_Tabela, .Numero_Parcela = Parcelas().Select(Function(P) P.Numero_Parcela).DefaultIfEmpty(0).Max() + 1}
        Limpar_Dados_Parcelas_Iguais()
    End Sub

    Private Function Parcelas() As List(Of View_Configuracoes_Tabelas_Divisao)
        Return If(Lista Is Nothing, New List(Of View_Configuracoes_Tabelas_Divisao), Lista.Cast(Of View_Configuracoes_Tabelas_Divisao)().ToList())
    End Function

    ''' <summary>Puts the installment typed (Linha) into the plan, replacing the one of the same number.</summary>
    Public Sub Adiciona_Parcela()
        Validar_Parcela(Linha, Parcelas())
        Dim Numero = Linha.Numero_Parcela
        Dim Existente = Parcelas().FirstOrDefault(Function(P) P.Numero_Parcela = Numero)
        If Existente Is Nothing Then
            Existente = New View_Configuracoes_Tabelas_Divisao With {.Ordem_Configuracao_Tabela = Ordem_Configuracao_Tabela, .Numero_Parcela = Numero}
            Lista.Add(Existente)
        End If
        Existente.Tipo_Intervalo = Linha.Tipo_Intervalo
        Existente.Qtde_Intervalo = If(Linha.Tipo_Intervalo = Vencimento_Fixo, 0, Linha.Qtde_Intervalo)
        Existente.Percentual_Sobre_Total = Linha.Percentual_Sobre_Total
    End Sub

    ''' <summary>
    ''' Refuses an installment without number, interval type or share, an installment after the first without interval
    ''' (unless its due date is fixed), and a share that takes the plan's total past 100 %.
    ''' </summary>
    Public Shared Sub Validar_Parcela(Parcela As View_Configuracoes_Tabelas_Divisao, Plano As IEnumerable(Of View_Configuracoes_Tabelas_Divisao))
        If Parcela.Numero_Parcela <= 0 Then Throw New Campo_Obrigatorio_Branco("Parcela")
        If String.IsNullOrWhiteSpace(Parcela.Tipo_Intervalo) Then Throw New Campo_Obrigatorio_Branco("Tipo de Intervalo")
        If Parcela.Tipo_Intervalo <> Vencimento_Fixo AndAlso Parcela.Numero_Parcela > 1 AndAlso Parcela.Qtde_Intervalo <= 0 Then Throw New Campo_Obrigatorio_Branco("Intervalo")
        If Parcela.Percentual_Sobre_Total <= 0 Then Throw New Campo_Obrigatorio_Branco("Perc. do Total")
        Dim Outras = Plano.Where(Function(P) P.Numero_Parcela <> Parcela.Numero_Parcela).Sum(Function(P) P.Percentual_Sobre_Total)
        If Outras + Parcela.Percentual_Sobre_Total > 100D Then
            Throw New Valor_Fora_Limites("Percentual", 0D, 100D - Outras, "A soma dos percentuais das parcelas não pode passar de 100%. Restam " & (100D - Outras).ToString("N2") & "% para esta parcela.")
        End If
    End Sub

    ''' <summary>Takes the installments out of the plan (they are deleted when the table is written).</summary>
    Public Sub Remove_Plano_Pagamento(Itens As IEnumerable(Of View_Configuracoes_Tabelas_Divisao))
        For Each Item In Itens.ToList()
            Lista.Remove(Item)
        Next
    End Sub

    ''' <summary>Brings an installment of the plan into Linha to be changed.</summary>
    Public Sub Prepara_Linha_Edicao(Item As View_Configuracoes_Tabelas_Divisao)
        If Item Is Nothing Then Exit Sub
        Linha = New View_Configuracoes_Tabelas_Divisao With {.Ordem_Configuracao_Tabela = Item.Ordem_Configuracao_Tabela, .Numero_Parcela = Item.Numero_Parcela,
                                                             .Tipo_Intervalo = Item.Tipo_Intervalo, .Qtde_Intervalo = Item.Qtde_Intervalo, .Percentual_Sobre_Total = Item.Percentual_Sobre_Total}
    End Sub

    ''' <summary>When the number typed is an installment of the plan, brings it into Linha to be changed.</summary>
    Public Sub Verifica_Parcela_Existente(Numero_Parcela As Decimal)
        Dim Existente = Parcelas().FirstOrDefault(Function(P) P.Numero_Parcela = Numero_Parcela)
        If Existente IsNot Nothing Then Prepara_Linha_Edicao(Existente)
    End Sub

    ''' <summary>Back to the defaults of the equal installments: one installment, a month after, the others monthly.</summary>
    Public Sub Limpar_Dados_Parcelas_Iguais()
        If Linha Is Nothing Then Linha = New View_Configuracoes_Tabelas_Divisao With {.Ordem_Configuracao_Tabela = Ordem_Configuracao_Tabela}
        Linha.Qtde_Parcelas = 1
        Linha.Tipo_Intervalo_Primeira = "M"
        Linha.Qtde_Primeira_Parcela = 1
        Linha.Tipo_Intervalo_Demais = "M"
        Linha.Qtde_Intervalo = 1
    End Sub

    ''' <summary>
    ''' Replaces the plan by Linha.Qtde_Parcelas equal installments: the first Qtde_Primeira_Parcela units of
    ''' Tipo_Intervalo_Primeira after the sale, the others every Qtde_Intervalo units of Tipo_Intervalo_Demais. The list
    ''' is changed on the Dispatcher when one is given (the screen's grid shows it).
    ''' </summary>
    Public Sub Adiciona_Parcelas_Iguais(Dispatcher As Dispatcher)
        Dim Novas = Parcelas_Iguais(Linha, Ordem_Configuracao_Tabela)
        Dim Trocar = Sub()
                         For Each Item In Parcelas()
                             Lista.Remove(Item)
                         Next
                         For Each Item In Novas
                             Lista.Add(Item)
                         Next
                     End Sub
        If Dispatcher Is Nothing Then Trocar() Else Dispatcher.Invoke(Trocar)
    End Sub

    ''' <summary>The equal installments Modelo asks for, the shares rounded to cents and the remainder in the last one.</summary>
    Public Shared Function Parcelas_Iguais(Modelo As View_Configuracoes_Tabelas_Divisao, Ordem_Tabela As Integer) As List(Of View_Configuracoes_Tabelas_Divisao)
        If Modelo.Qtde_Parcelas <= 0 Then Throw New Campo_Obrigatorio_Branco("Parcelas")
        If String.IsNullOrWhiteSpace(Modelo.Tipo_Intervalo_Primeira) Then Throw New Campo_Obrigatorio_Branco("Tipo de Intervalo Primeira Parcela")
        If Modelo.Qtde_Parcelas > 1 AndAlso String.IsNullOrWhiteSpace(Modelo.Tipo_Intervalo_Demais) Then Throw New Campo_Obrigatorio_Branco("Tipo de Intervalo Demais Parcelas")
        Dim Percentual = Math.Round(100D / Modelo.Qtde_Parcelas, 2)
        Dim Novas As New List(Of View_Configuracoes_Tabelas_Divisao)
        For Numero = 1 To Modelo.Qtde_Parcelas
            Dim Primeira = (Numero = 1)
            Novas.Add(New View_Configuracoes_Tabelas_Divisao With {
                .Ordem_Configuracao_Tabela = Ordem_Tabela,
                .Numero_Parcela = Numero,
                .Tipo_Intervalo = If(Primeira, Modelo.Tipo_Intervalo_Primeira, Modelo.Tipo_Intervalo_Demais),
                .Qtde_Intervalo = If(Primeira, Modelo.Qtde_Primeira_Parcela, Modelo.Qtde_Intervalo),
                .Percentual_Sobre_Total = If(Numero = Modelo.Qtde_Parcelas, 100D - Percentual * (Modelo.Qtde_Parcelas - 1), Percentual)})
        Next
        Return Novas
    End Function

    ''' <summary>Writes the plan of the table Ordem_Tabela (the table's Ordem once it is stored).</summary>
    Public Overloads Sub Gravar_Lista(Ordem_Tabela As Integer)
        Ordem_Configuracao_Tabela = Ordem_Tabela
        For Each Item In Parcelas()
            Item.Ordem_Configuracao_Tabela = Ordem_Tabela
        Next
        Gravar_Lista()
    End Sub

End Class
