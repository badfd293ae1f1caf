Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Permissao
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the service orders by technician (the order's first): the orders of the branch, technician and customer
''' chosen (all when none) opened in the period, in the situation and general kind chosen, finalized (delivered) in the
''' finalization period when one is given, under their technician. Corporate edition only. Pesquisar_OS_Tecnico reads
''' them and raises Pesquisa_Concluida; Abrir_Relatorio prints them.
''' </summary>
Public Class Classe_OS_Tecnico_Relatorio
    Inherits Classe_OS_Relatorio

    Public ReadOnly Property Detalhe_Tecnico As New Detalhes_Sub_Tabela(Of Funcionarios)(Conexao, "Codigo", "Nome", "Ordem")

    Protected Overrides ReadOnly Property Filtro_Tecnico As Detalhes_Sub_Tabela
        Get
            Return Detalhe_Tecnico
        End Get
    End Property

    ''' <summary>
    ''' Refused (Relatorio_Exclusivo_Corporate) unless the licence grants the Corporate edition; opening dates required; a
    ''' finalization period needs both dates, the final not before the initial.
    ''' </summary>
    Public Overrides Sub Validar()
        If Not Ambiente.Seguranca.Habilita_Corporate Then Throw New Relatorio_Exclusivo_Corporate()
        MyBase.Validar()
    End Sub

    ''' <summary>The orders of the filters (Lista); Pesquisa_Concluida follows (with the error, if any).</summary>
    Public Sub Pesquisar_OS_Tecnico()
        Pesquisar()
    End Sub

    Protected Overrides Function Grupo(Linha As Linha_OS) As String
        Return Linha.Tecnico
    End Function

    ''' <summary>The screen marks the finalization dates of a Campo_Obrigatorio_Branco named "Data Inicial Conclusao" or "Data Final Conclusao".</summary>
    Protected Overrides Function Erro_Conclusao(Final As Boolean, Mensagem As String) As Exception
        Return New Campo_Obrigatorio_Branco(If(Final, "Data Final Conclusao", "Data Inicial Conclusao"), Mensagem)
    End Function

    ''' <summary>The orders under their technician.</summary>
    Protected Overrides Function Novo_Layout() As Modelo_Relatorio
        Dim Layout As New Modelo_Relatorio("OS - Técnico")
        Layout.Campo_Grupo = "Tecnico"
        Layout.Titulo_Grupo = "Técnico: "
        Return Layout.Coluna("Numero", "OS").Coluna("Data", "Abertura", "dd/MM/yyyy").Coluna("Cliente", "Cliente").Coluna("Item", "Item")
    End Function

End Class
