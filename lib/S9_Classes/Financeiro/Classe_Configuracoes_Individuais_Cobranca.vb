Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The configuration of one collection step (Passo, edited in place by its panel): Valida_Dados checks what its
''' kind needs, Retorna_Passo_Para_Original drops what was typed. Nome is the kind's caption; Quantidade_Passos the
''' steps of the group and Dias_Passo_Anterior the days after which the step before it is taken.
''' </summary>
Public Class Classe_Configuracoes_Individuais_Cobranca
    Inherits BindableBase

    Private ReadOnly _Original As Grupos_Passos_Cobranca_Itens

    Public ReadOnly Property Nome As String
    Public ReadOnly Property Passo As Grupos_Passos_Cobranca_Itens
    Public ReadOnly Property Quantidade_Passos As Integer
    Public ReadOnly Property Dias_Passo_Anterior As Integer

    ''' <summary>The protest office a protest step sends the titles to (Passo.Ordem_Protesto).</summary>
    Public ReadOnly Property Detalhe_Protesto As New Detalhes_Sub_Tabela(Of Protestos, Grupos_Passos_Cobranca_Itens)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public Sub New(Nome As String, Passo As Grupos_Passos_Cobranca_Itens, Quantidade_Passos As Integer, Dias_Passo_Anterior As Integer)
        Me.Nome = Nome
        Me.Passo = Passo
        Me.Quantidade_Passos = Quantidade_Passos
        Me.Dias_Passo_Anterior = Dias_Passo_Anterior
        _Original = Copiar(Passo)
        If Passo.Ordem_Protesto <> 0 Then Detalhe_Protesto.Valor_Salvar = Passo.Ordem_Protesto
        AddHandler Detalhe_Protesto.Valor_SalvarChanged, Sub() Passo.Ordem_Protesto = CInt(Val(If(Detalhe_Protesto.Valor_Salvar, 0)))
    End Sub

    Private _Lista_Layouts_Email As List(Of Configuracoes_Email_Layout)
    ''' <summary>The e-mail layouts of the collection an e-mail step may be linked to (read on first use).</summary>
    Public ReadOnly Property Lista_Layouts_Email As List(Of Configuracoes_Email_Layout)
        Get
            If _Lista_Layouts_Email Is Nothing Then
                Using Contexto = Classe_Cobranca_Manutencao.Conectar()
                    _Lista_Layouts_Email = Classe_Cobranca_Manutencao_Passo_Email.Layouts_Cobranca(Contexto)
                End Using
            End If
            Return _Lista_Layouts_Email
        End Get
    End Property

    Friend Shared Function Copiar(Passo As Grupos_Passos_Cobranca_Itens) As Grupos_Passos_Cobranca_Itens
        Dim Copia As New Grupos_Passos_Cobranca_Itens
        For Each Propriedade In GetType(Grupos_Passos_Cobranca_Itens).GetProperties().Where(Function(P) P.CanWrite)
            Propriedade.SetValue(Copia, Propriedade.GetValue(Passo))
        Next
        Return Copia
    End Function

    ''' <summary>Puts back the values the step had when its configuration was opened.</summary>
    Public Sub Retorna_Passo_Para_Original()
        For Each Propriedade In GetType(Grupos_Passos_Cobranca_Itens).GetProperties().Where(Function(P) P.CanWrite)
            Propriedade.SetValue(Passo, Propriedade.GetValue(_Original))
        Next
    End Sub

    Private Function E_Do_Tipo(Tipo As Passos_Cobranca) As Boolean
        Return Passo.Tipo_Passo = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Tipo))
    End Function

    ''' <summary>
    ''' Raises Campo_Obrigatorio_Branco for what the step lacks: days overdue after those of the step before it
    ''' (field "Enviar Após" for a protest, else "Dias Atraso"), a description, an e-mail step's layout ("Layout de
    ''' E-mail") and a protest step's office ("Protesto").
    ''' </summary>
    Public Sub Valida_Dados()
        Dim Protesto = E_Do_Tipo(Passos_Cobranca.EnviaProtesto)
        If Protesto AndAlso Passo.Ordem_Protesto = 0 Then Throw New Campo_Obrigatorio_Branco("Protesto", "Informe o cartório de protesto.")
        If Passo.Dias_Atraso <= Dias_Passo_Anterior Then
            Throw New Campo_Obrigatorio_Branco(If(Protesto, "Enviar Após", "Dias Atraso"),
                                               "Informe mais de " & Dias_Passo_Anterior & " dia(s) de atraso (os do passo anterior).")
        End If
        If String.IsNullOrWhiteSpace(Passo.Descricao) Then Throw New Campo_Obrigatorio_Branco("Descrição")
        If E_Do_Tipo(Passos_Cobranca.EnviaE_Mail) AndAlso Passo.Ordem_Layout_Email = 0 Then
            Throw New Campo_Obrigatorio_Branco("Layout de E-mail", "Escolha ou crie o layout do e-mail.")
        End If
    End Sub

End Class
