Imports System.Globalization
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the birthdays of the contacts of customers and suppliers (Cli_For_Contatos: Dia_Aniv, Mes_Aniv): those
''' born between Dia_Inicial and Dia_Final of the month Mes, whose phone holds the number typed in Telefone (any when
''' blank), of the customers of one branch only when Apenas_Uma_Filial (Detalhe_Filial_Cliente), by day and name.
''' Detalhe_Filial is the branch printed in the header; Imprimir_Telefone adds the phone column.
''' </summary>
Public Class Classe_Cli_For_Aniversario
    Inherits S9Classe_Dados(Of Cli_For_Contatos)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Filial_Cliente As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Private _Dia_Inicial As Integer? = 1
    Private _Dia_Final As Integer? = 31
    Private _Mes As Object = Date.Today.Month
    Private _Telefone As String = ""
    Private _Imprimir_Telefone As Boolean = True
    Private _Apenas_Uma_Filial As Boolean

    Public Property Dia_Inicial As Integer?
        Get
            Return _Dia_Inicial
        End Get
        Set(value As Integer?)
            SetProperty(_Dia_Inicial, value)
        End Set
    End Property

    Public Property Dia_Final As Integer?
        Get
            Return _Dia_Final
        End Get
        Set(value As Integer?)
            SetProperty(_Dia_Final, value)
        End Set
    End Property

    ''' <summary>The month chosen: its number or its name.</summary>
    Public Property Mes As Object
        Get
            Return _Mes
        End Get
        Set(value As Object)
            SetProperty(_Mes, value)
        End Set
    End Property

    Public Property Telefone As String
        Get
            Return _Telefone
        End Get
        Set(value As String)
            SetProperty(_Telefone, value)
        End Set
    End Property

    Public Property Imprimir_Telefone As Boolean
        Get
            Return _Imprimir_Telefone
        End Get
        Set(value As Boolean)
            SetProperty(_Imprimir_Telefone, value)
        End Set
    End Property

    Public Property Apenas_Uma_Filial As Boolean
        Get
            Return _Apenas_Uma_Filial
        End Get
        Set(value As Boolean)
            SetProperty(_Apenas_Uma_Filial, value)
        End Set
    End Property

    ''' <summary>The number of the month chosen (1 to 12; 0 when none): "3", "03" or "Março".</summary>
    Public Shared Function Numero_Mes(Mes As Object) As Integer
        Dim Texto = Convert.ToString(Mes).Trim()
        Dim Numero As Integer
        If Integer.TryParse(Texto, Numero) Then Return If(Numero >= 1 AndAlso Numero <= 12, Numero, 0)
        Dim Nomes = New CultureInfo("pt-BR").DateTimeFormat.MonthNames
        For i = 0 To 11
            If String.Equals(Nomes(i), Texto, StringComparison.CurrentCultureIgnoreCase) Then Return i + 1
        Next
        Return 0
    End Function

    ''' <summary>The digits of a phone as typed (the mask left out).</summary>
    Public Shared Function Digitos(Texto As String) As String
        Return New String(If(Texto, "").Where(Function(C) Char.IsDigit(C)).ToArray())
    End Function

    ' Read when the search runs, so a search repeated takes the filters as they are then.
    Private ReadOnly Property Mes_Escolhido As Short
        Get
            Return CShort(Numero_Mes(Mes))
        End Get
    End Property
    Private ReadOnly Property Ordem_Filial_Cliente As Integer
        Get
            Return If(Apenas_Uma_Filial, CInt(If(Detalhe_Filial_Cliente.Valor_Salvar, 0)), 0)
        End Get
    End Property
    Private ReadOnly Property Telefone_Escolhido As String
        Get
            Return Digitos(Telefone)
        End Get
    End Property

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Return From C In Contexto_Pesquisa.Set(Of Cli_For_Contatos)()
               Join P In Contexto_Pesquisa.Set(Of Cli_For)() On C.Ordem_Cli_For Equals P.Ordem
               Where C.Mes_Aniv = Me.Mes_Escolhido AndAlso C.Dia_Aniv >= Me.Dia_Inicial AndAlso C.Dia_Aniv <= Me.Dia_Final AndAlso
                     (Me.Ordem_Filial_Cliente = 0 OrElse P.Ordem_Filial = Me.Ordem_Filial_Cliente) AndAlso
                     (Me.Telefone_Escolhido = "" OrElse C.Telefone.Replace("(", "").Replace(")", "").Replace("-", "").Replace(" ", "").Contains(Me.Telefone_Escolhido))
               Order By C.Dia_Aniv, C.Nome
               Select New Linha_Aniversario_Contato With {.Dia = C.Dia_Aniv, .Mes = C.Mes_Aniv, .Contato = C.Nome, .Cargo = C.Cargo,
                                                         .Telefone = C.Telefone, .Email = C.Email, .Codigo_Cli_For = P.Codigo, .Cli_For = P.Nome}
    End Function

    ''' <summary>Prints the birthdays read by the search.</summary>
    Public Sub Chamada_Abrir_Relatorio_Contato()
        Dim Layout As New Modelo_Relatorio("Aniversariantes do Mês")
        Layout.Coluna("Dia", "Dia", "00").Coluna("Contato", "Contato").Coluna("Cargo", "Cargo")
        If Imprimir_Telefone Then Layout.Coluna("Telefone", "Telefone")
        Layout.Coluna("Email", "E-mail").Coluna("Codigo_Cli_For", "Código").Coluna("Cli_For", "Cliente/Fornecedor")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = If(Detalhe_Filial.Valor_Salvar Is Nothing, Ambiente.Sistema.Nome_Empresa, Convert.ToString(Detalhe_Filial.Valor_Detalhe))})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = String.Format("{0:00} a {1:00} de {2}", Dia_Inicial, Dia_Final,
                                                                                         New CultureInfo("pt-BR").DateTimeFormat.GetMonthName(Math.Max(1, CInt(Mes_Escolhido))))})
        If Apenas_Uma_Filial Then Layout.Filtro("Filial do Cliente", Detalhe_Filial_Cliente.Valor_Detalhe)
        Layout.Filtro("Telefone", Telefone)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Lista, Layout)
    End Sub

End Class
