Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The filter of the sent e-mails maintenance: the sender and configuration searched, and the criteria of a bulk
''' deletion (by configuration, by period, by sender).
''' </summary>
Public Class Classe_Emails_Enviados_Filtros
    Inherits BindableBase

    ''' <summary>How many e-mails a page of the search shows.</summary>
    Public Property Registros_Pagina As Integer = 50

    ''' <summary>The sender and the e-mail configuration searched (none: any).</summary>
    Public ReadOnly Property Detalhe_Funcionario As New Detalhes_Sub_Tabela(Of Funcionarios)(S9DbContext.Conexao, "Codigo", "Apelido", "Ordem")
    Public Property Ordem_Configuracao_Email As Integer

    ''' <summary>Which criteria a bulk deletion uses, with their values.</summary>
    Public Property Apagar_Por_Configuracao As Boolean
    Public Property Apagar_Por_Data As Boolean
    Public Property Apagar_Por_Funcionario As Boolean
    Public Property Ordem_Configuracao_Email_Criterios As Integer
    Public Property Data_Inicial As Date?
    Public Property Data_Final As Date?
    Public ReadOnly Property Detalhe_Funcionario_Criterios As New Detalhes_Sub_Tabela(Of Funcionarios)(S9DbContext.Conexao, "Codigo", "Apelido", "Ordem")

End Class
