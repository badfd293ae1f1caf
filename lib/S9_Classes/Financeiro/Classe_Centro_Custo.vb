Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The cost centres (table Centro_Custo): code and name, and their split among departments.
''' </summary>
Public Class Classe_Centro_Custo
    Inherits Classe_Financeiro_Cadastro_Base(Of Centro_Custo)

    Public ReadOnly Property Controlador_Departamento As New Classe_Centro_Custo_Departamento

    ''' <summary>True when the screen was opened from another register to add a centre to it.</summary>
    Public Property Cadastro_Externo As Boolean

    Private _Dirty As Boolean
    ''' <summary>True while the screen holds unsaved changes.</summary>
    Public ReadOnly Property Dirty As Boolean
        Get
            Return _Dirty
        End Get
    End Property

    ''' <summary>The screen tells whether it holds unsaved changes.</summary>
    Public Sub Informa_Dirty(Dirty As Boolean)
        SetProperty(_Dirty, Dirty, "Dirty")
    End Sub

    ''' <summary>The header of the department list is enabled only while the list has departments.</summary>
    Public ReadOnly Property Habilita_Cabecalho_Lista As Boolean
        Get
            Return Controlador_Departamento.Lista_Tem_Registros
        End Get
    End Property

    Public Overrides Property Linha As Centro_Custo
        Get
            Return MyBase.Linha
        End Get
        Set(value As Centro_Custo)
            MyBase.Linha = value
            Controlador_Departamento.Pesquisar(If(value Is Nothing, 0, value.Ordem))
            Envia_Propriedade_Alterada("Habilita_Cabecalho_Lista")
        End Set
    End Property

    ''' <summary>
    ''' Besides code and name, each department of the split is required, and the shares of a split add up to 100%:
    ''' over it the screen sends the user to remove a division, short of it to add one.
    ''' </summary>
    Protected Overrides Sub Validar_Obrigatorios()
        MyBase.Validar_Obrigatorios()
        If Not Controlador_Departamento.Lista_Tem_Registros Then Exit Sub
        Dim Divisao = Controlador_Departamento.Lista.Cast(Of View_Centro_Custo_Departamento)().ToList()
        If Divisao.Any(Function(D) D.Ordem_Departamento = 0) Then Throw New Campo_Obrigatorio_Branco("Departamento")
        Dim Total = Divisao.Sum(Function(D) D.Percentual)
        If Total > 100D Then Throw New Campo_Incorreto("Percentual Maior", "A soma dos percentuais dos departamentos (" & Total.ToString("N2") & "%) passa de 100%.")
        If Total < 100D Then Throw New Campo_Incorreto("Percentual Menor", "A soma dos percentuais dos departamentos (" & Total.ToString("N2") & "%) não chega a 100%.")
    End Sub

    ''' <summary>Writes the centre, then its departments (a new centre gets its Ordem when first written).</summary>
    Public Overrides Sub Gravar_Linha()
        MyBase.Gravar_Linha()
        Controlador_Departamento.Gravar_Departamentos(Linha.Ordem)
    End Sub

End Class
