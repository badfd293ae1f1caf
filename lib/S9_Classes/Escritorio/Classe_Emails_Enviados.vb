Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The e-mails the system sent (table View_Emails_Enviados): searched by sender and configuration, newest
''' first, a page at a time; the chosen ones or those meeting the deletion criteria are deleted.
''' </summary>
Public Class Classe_Emails_Enviados
    Inherits S9Classe_Dados(Of View_Emails_Enviados)

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    Public ReadOnly Property Controlador_Filtro As New Classe_Emails_Enviados_Filtros

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Consulta = Contexto_Pesquisa.Set(Of View_Emails_Enviados)().AsQueryable()
        Dim Funcionario = CInt(Val(If(Controlador_Filtro.Detalhe_Funcionario.Valor_Salvar, 0)))
        If Funcionario <> 0 Then Consulta = Consulta.Where(Function(E) E.Ordem_Funcionario = Funcionario)
        Dim Configuracao = Controlador_Filtro.Ordem_Configuracao_Email
        If Configuracao <> 0 Then Consulta = Consulta.Where(Function(E) E.Ordem_Configuracao_Email = Configuracao)
        Return Consulta.OrderByDescending(Function(E) E.Data).ThenByDescending(Function(E) E.Ordem)
    End Function

    ''' <summary>Searches from the first page (Atualizar: read again what changed elsewhere).</summary>
    Public Overloads Sub Pesquisar(Atualizar As Boolean)
        Qtde_Por_Pagina = Controlador_Filtro.Registros_Pagina
        Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1, Atualizar:=True, Sem_Rastreamento:=Not Atualizar)
    End Sub

    ''' <summary>Checks that each criterion marked has its value.</summary>
    Public Sub Valida_Dados_Apagar_Criterios()
        With Controlador_Filtro
            If .Apagar_Por_Data Then
                If Not .Data_Inicial.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial")
                If Not .Data_Final.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final")
                If .Data_Inicial.Value > .Data_Final.Value Then Throw New Campo_Incorreto("Data Inicial", "A data inicial deve ser anterior à data final.")
            End If
            If .Apagar_Por_Funcionario AndAlso CInt(Val(If(.Detalhe_Funcionario_Criterios.Valor_Salvar, 0))) = 0 Then Throw New Campo_Obrigatorio_Branco("Funcionário")
            If .Apagar_Por_Configuracao AndAlso .Ordem_Configuracao_Email_Criterios = 0 Then Throw New Campo_Obrigatorio_Branco("Configuração")
        End With
    End Sub

    ''' <summary>The e-mails meeting every criterion marked.</summary>
    Private Function Por_Criterios(Contexto As S9DbContext) As IQueryable(Of View_Emails_Enviados)
        Dim Consulta = Contexto.Set(Of View_Emails_Enviados)().AsQueryable()
        With Controlador_Filtro
            If .Apagar_Por_Data Then
                Dim Inicio = .Data_Inicial.Value.Date, Fim = .Data_Final.Value.Date.AddDays(1)
                Consulta = Consulta.Where(Function(E) E.Data >= Inicio AndAlso E.Data < Fim)
            End If
            If .Apagar_Por_Funcionario Then
                Dim Funcionario = CInt(Val(.Detalhe_Funcionario_Criterios.Valor_Salvar))
                Consulta = Consulta.Where(Function(E) E.Ordem_Funcionario = Funcionario)
            End If
            If .Apagar_Por_Configuracao Then
                Dim Configuracao = .Ordem_Configuracao_Email_Criterios
                Consulta = Consulta.Where(Function(E) E.Ordem_Configuracao_Email = Configuracao)
            End If
        End With
        Return Consulta
    End Function

    ''' <summary>How many e-mails the deletion by criteria would remove.</summary>
    Public ReadOnly Property Quantidade_Emails_Apagar_Criterios As Integer
        Get
            Return Por_Criterios(Contexto_Linha).Count()
        End Get
    End Property

    Public Sub Apagar_Emails_Por_Criterio()
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID, False)
            Contexto.Set(Of View_Emails_Enviados)().RemoveRange(Por_Criterios(Contexto).ToList())
            Contexto.SaveChanges()
        End Using
    End Sub

    ''' <summary>Deletes the e-mails chosen on the list.</summary>
    Public Sub Apaga_Selecionados(Emails As IEnumerable(Of View_Emails_Enviados))
        Dim Ordens = Emails.Select(Function(E) E.Ordem).ToList()
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID, False)
            Contexto.Set(Of View_Emails_Enviados)().RemoveRange(Contexto.Set(Of View_Emails_Enviados)().Where(Function(E) Ordens.Contains(E.Ordem)).ToList())
            Contexto.SaveChanges()
        End Using
    End Sub

End Class
