
''' <summary>
''' Cria, pelo nome, as classes de controle de S9_Classes (Classe_&lt;Nome&gt;) para uso fora da tela que as
''' conhece, identificadas pelo formato pedido (Usuario: as classes a serviço do usuário atual).
''' </summary>
Public Class Controle_Classes

    Public Enum Formatos_Identificacao
        Usuario
    End Enum

    Private Const Biblioteca_Classes As String = "S9_Classes"

    Public Sub New(Formato As Formatos_Identificacao)
        Me.Formato = Formato
    End Sub

    Public ReadOnly Property Formato As Formatos_Identificacao

    ''' <summary>
    ''' Uma nova instância de S9_Classes.Classe_&lt;Nome&gt; (ex.: "Funcionarios"), criada pelo construtor sem
    ''' parâmetros ou, sem ele, pelo construtor só de opções Boolean, todas desligadas. Nothing quando a classe
    ''' não existe.
    ''' </summary>
    Public Function Retorna_Classe(Nome As String) As Object
        Dim Tipo = Localiza_Tipo(Biblioteca_Classes & ".Classe_" & Nome)
        If Tipo Is Nothing Then Return Nothing

        Dim Sem_Parametros = Tipo.GetConstructor(Type.EmptyTypes)
        If Sem_Parametros IsNot Nothing Then Return Sem_Parametros.Invoke(Nothing)

        For Each Construtor In Tipo.GetConstructors().OrderBy(Function(C) C.GetParameters().Length)
            Dim Parametros = Construtor.GetParameters()
            If Parametros.All(Function(P) P.ParameterType Is GetType(Boolean)) Then
                Return Construtor.Invoke(Parametros.Select(Function(P) CObj(False)).ToArray())
            End If
        Next
        Return Nothing
    End Function

    Private Shared Function Localiza_Tipo(Nome_Completo As String) As Type
        Dim Tipo = Type.GetType(Nome_Completo & ", " & Biblioteca_Classes, False)
        If Tipo IsNot Nothing Then Return Tipo
        For Each Montagem In AppDomain.CurrentDomain.GetAssemblies()
            Tipo = Montagem.GetType(Nome_Completo, False)
            If Tipo IsNot Nothing Then Return Tipo
        Next
        Return Nothing
    End Function

End Class
