Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The notices an employee may choose not to see again (Tela_Aviso_Temporario_Funcionario and
''' its "não mostrar novamente" box): each notice is shown until the employee ticks it off, and
''' a settings screen may turn it on again. The choice is kept per employee with the screens'
''' settings (Configuracoes_Filtros, screen AVISOS_TEMPORARIOS, one field per notice).
''' </summary>
Public Class Classe_Avisos_Temporarios_Funcionarios

    Public Enum Avisos_Funcoes
        Veio_da_Saida
        Carga_Tributaria
        Grid_Produtos_Sem_Carga_Tributaria
        Trocar_Usuario
        Busca_Documentos
    End Enum

    Private Const Tela_Avisos As String = "AVISOS_TEMPORARIOS"

    ''' <summary>Whether the current employee still sees the notice (True until turned off).</summary>
    Public Shared Function Exibir_Funcao(Funcao As Avisos_Funcoes) As Boolean
        Dim Valor = Configuracoes().Valor_Campo(Funcao.ToString, Boolean.TrueString)
        Return Not String.Equals(CStr(Valor), Boolean.FalseString, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>Keeps whether the current employee sees the notice from now on.</summary>
    Public Shared Sub Atualizar_Funcao(Funcao As Avisos_Funcoes, Exibir As Boolean)
        Dim Dados = Configuracoes()
        Dados.Valor_Campo(Funcao.ToString) = If(Exibir, Boolean.TrueString, Boolean.FalseString)
        Dados.Gravar_Lista_Sync()
    End Sub

    Private Shared Function Configuracoes() As Classe_Configuracoes_Filtros
        Dim Usuario As Integer = If(Ambiente.Usuario_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Usuario_Atual.Instancia.Ordem))
        Return New Classe_Configuracoes_Filtros(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, 0, Usuario, Tela_Avisos, "", True)
    End Function

End Class
