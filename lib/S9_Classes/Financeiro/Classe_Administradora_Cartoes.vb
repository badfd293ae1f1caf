Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The card administrators (table Administradoras_Cartao): code, name, brand (Detalhe_Bandeira) and kind of card
''' (Tipo: credit, debit or voucher card), with the branches and installment ranges they are accepted for
''' (Controlador_Cartao_Filial). A debit card is paid in one installment only.
''' </summary>
Public Class Classe_Administradora_Cartoes
    Inherits Classe_Financeiro_Cadastro_Base(Of Administradoras_Cartao)

    Public ReadOnly Property Detalhe_Bandeira As New Detalhes_Sub_Tabela(Of Bandeiras, Administradoras_Cartao)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Controlador_Cartao_Filial As New Classe_Administradora_Cartoes_Filial

    Private _Controlador_Permissoes As Permissoes_Administradora_Cartoes
    Private _Controlador_Filtro As Classe_Configuracoes_Filtros_Administradora_Cartoes

    ''' <summary>The filters of the search (kinds of card, brand, branch), kept per user (read on first use).</summary>
    Public ReadOnly Property Controlador_Filtro As Classe_Configuracoes_Filtros_Administradora_Cartoes
        Get
            If _Controlador_Filtro Is Nothing Then _Controlador_Filtro = New Classe_Configuracoes_Filtros_Administradora_Cartoes(True)
            Return _Controlador_Filtro
        End Get
    End Property

    Protected Overrides Function Filtros_Busca(Consulta As IQueryable(Of Administradoras_Cartao), Contexto As S9DbContext) As IQueryable(Of Administradoras_Cartao)
        Return Controlador_Filtro.Aplicar(Consulta, Contexto)
    End Function

    ''' <summary>The name of another administrator with the code Codigo, or "" when no other one has it.</summary>
    Public Shadows Function Busca_Codigo_Repetido(Codigo As Object) As String
        Return Nome_Codigo_Repetido(Codigo)
    End Function

    ''' <summary>
    ''' Tells the bound buttons of the branch ranges (add, edit, copy, remove) to read their state again, after the
    ''' ranges or the permissions changed.
    ''' </summary>
    Public Sub Atualiza_Propriedades_Botoes()
        Controlador_Cartao_Filial.Envia_Propriedade_Alterada("Lista_Tem_Registros")
        Envia_Propriedade_Alterada("Controlador_Permissoes")
        Envia_Propriedade_Alterada("Controlador_Cartao_Filial")
    End Sub

    ''' <summary>What the employee logged in may do with the administrator's branches (read on first use).</summary>
    Public ReadOnly Property Controlador_Permissoes As Permissoes_Administradora_Cartoes
        Get
            If _Controlador_Permissoes Is Nothing Then
                _Controlador_Permissoes = New Permissoes_Administradora_Cartoes(If(Ambiente.Usuario_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Usuario_Atual.Instancia.Ordem)))
            End If
            Return _Controlador_Permissoes
        End Get
    End Property

    ''' <summary>The kinds of card an administrator may be.</summary>
    Public Shared ReadOnly Property Tipos_Cartao As Tipos_Conta() = {Tipos_Conta.Cart_o_de_Cr_dito, Tipos_Conta.Cart_o_de_D_bito, Tipos_Conta.Cart_o_de_Conv_nio}

    ''' <summary>The kinds of card (Tipos_Cartao) as the type combo offers them: the code is the row's Tipo.</summary>
    Public ReadOnly Property Lista_Tipos_Cartao As JaltaRio_Funcoes.Lista_Combo = JaltaRio_Funcoes.Ex_Enumeradores.Listar(Of Tipos_Conta)(Nothing, Function(E) Tipos_Cartao.Contains(CType(E.Valor, Tipos_Conta)))

    Public Overrides Property Linha As Administradoras_Cartao
        Get
            Return MyBase.Linha
        End Get
        Set(value As Administradoras_Cartao)
            MyBase.Linha = value
            If value IsNot Nothing Then Detalhe_Bandeira.Valor_Salvar = value.Ordem_Bandeira
            If value IsNot Nothing AndAlso value.Ordem <> 0 Then
                Controlador_Cartao_Filial.Carregar(value.Ordem)
            Else
                Controlador_Cartao_Filial.Configuracoes.Clear()
                Controlador_Cartao_Filial.Atualizar_Lista()
            End If
        End Set
    End Property

    ''' <summary>The ranges a debit card does not accept (more than one installment).</summary>
    Private Function Filiais_Nao_Aceitas() As List(Of Administradoras_Cartao_Filial_Conta)
        If Linha Is Nothing OrElse Linha.Tipo <> Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipos_Conta.Cart_o_de_D_bito) Then Return New List(Of Administradoras_Cartao_Filial_Conta)
        Return Controlador_Cartao_Filial.Configuracoes.Where(Function(C) C.Parcela_Maxima > 1).ToList()
    End Function

    ''' <summary>
    ''' Raises the exception of the first rule the administrator breaks: code, name, brand and kind required
    ''' (Campo_Obrigatorio_Branco); a debit card with branch ranges of more than one installment
    ''' (Campo_Incorreto, field Excluir_Filiais: they may be removed by Remover_Filiais_Com_Dados_Nao_Aceitos_em_Cartao).
    ''' </summary>
    Public Sub Validar()
        If String.IsNullOrWhiteSpace(Linha.Codigo) Then Throw New Campo_Obrigatorio_Branco("Código")
        If String.IsNullOrWhiteSpace(Linha.Nome) Then Throw New Campo_Obrigatorio_Branco("Nome")
        If Detalhe_Bandeira.Valor_Salvar Is Nothing OrElse Val(Detalhe_Bandeira.Valor_Salvar) = 0 Then Throw New Campo_Obrigatorio_Branco("Bandeira")
        If String.IsNullOrWhiteSpace(Linha.Tipo) Then Throw New Campo_Obrigatorio_Branco("Tipo")
        If Filiais_Nao_Aceitas().Count > 0 Then
            Throw New Campo_Incorreto("Excluir_Filiais", "O cartão de débito só aceita uma parcela, e há filiais habilitadas com mais parcelas. Deseja excluí-las?")
        End If
    End Sub

    ''' <summary>Checks the administrator (Validar) and writes it.</summary>
    Public Overrides Sub Gravar_Linha()
        If Linha Is Nothing Then
            MyBase.Gravar_Linha()
            Exit Sub
        End If
        Linha.Ordem_Bandeira = CInt(Val(If(Detalhe_Bandeira.Valor_Salvar, 0)))
        Validar()
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>Removes the branch ranges the kind of card does not accept.</summary>
    Public Sub Remover_Filiais_Com_Dados_Nao_Aceitos_em_Cartao()
        For Each Configuracao In Filiais_Nao_Aceitas()
            If Configuracao.Ordem = 0 Then
                Controlador_Cartao_Filial.Configuracoes.Remove(Configuracao)
            Else
                Controlador_Cartao_Filial.Remove_Filial(Configuracao.Ordem)
            End If
        Next
        Controlador_Cartao_Filial.Atualizar_Lista()
    End Sub

    ''' <summary>Writes the branch range being edited, for this administrator.</summary>
    Public Sub Gravar_Filial()
        If Linha Is Nothing OrElse Linha.Ordem = 0 Then Throw New Campo_Obrigatorio_Branco("Código Cartão", "Grave o cartão antes de habilitar filiais.")
        Controlador_Cartao_Filial.Linha.Ordem_Administradora_Cartao = Linha.Ordem
        If Linha.Tipo = Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipos_Conta.Cart_o_de_D_bito) AndAlso Controlador_Cartao_Filial.Linha.Parcela_Maxima > 1 Then
            Throw New Campo_Incorreto("Parcela Máxima", "O cartão de débito só aceita uma parcela.")
        End If
        Controlador_Cartao_Filial.Confirmar_Linha()
    End Sub

End Class
