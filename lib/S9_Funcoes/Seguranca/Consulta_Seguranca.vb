Namespace Seguranca
    ''' <summary>
    ''' Consultar_Seguranca and Tipo_Funcao at the level of the Seguranca namespace, for the screens that import it and
    ''' call them without the class name; they answer as Classe_Segurancas.Consultar_Seguranca.
    ''' </summary>
    Public Module Consulta_Seguranca

        Public Enum Tipo_Funcao
            Acessar = Classe_Segurancas.Tipo_Funcao.Acessar
            Incluir = Classe_Segurancas.Tipo_Funcao.Incluir
            Inclusao = Classe_Segurancas.Tipo_Funcao.Inclusao
            Cadastrar = Classe_Segurancas.Tipo_Funcao.Cadastrar
            Alterar = Classe_Segurancas.Tipo_Funcao.Alterar
            Alteracao = Classe_Segurancas.Tipo_Funcao.Alteracao
            Excluir = Classe_Segurancas.Tipo_Funcao.Excluir
            Apagar = Classe_Segurancas.Tipo_Funcao.Apagar
        End Enum

        Public Function Consultar_Seguranca(Funcionario As Integer, Tela As String, Optional Funcao As Tipo_Funcao = Tipo_Funcao.Acessar,
                                            Optional Componente As Object = Nothing, Optional Mensagem As String = "",
                                            Optional Exibir_Mensagem As Boolean = True) As Boolean
            Return Classe_Segurancas.Consultar_Seguranca(Funcionario, Tela, CType(Funcao, Classe_Segurancas.Tipo_Funcao), Componente,
                                                         Mensagem, Exibir_Mensagem)
        End Function

        ''' <summary>Whether the employee has the function (a button's, ...) of the screen; the refusal is shown over Componente.</summary>
        Public Function Funcao_Existe(Funcionario As Integer, Tela As String, Funcao As Classe_Segurancas.Tipo_Funcao,
                                      Optional Componente As Object = Nothing) As Boolean
            Return Classe_Segurancas.Consultar_Seguranca(Funcionario, Tela, Funcao, Componente)
        End Function

    End Module
End Namespace
