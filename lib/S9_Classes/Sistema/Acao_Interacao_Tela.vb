Imports System.Reflection
Imports System.Windows
Imports S9_Funcoes

''' <summary>
''' Opens, from a notice, the maintenance screen of the row behind it: the screen is found by its class name (the
''' last part of "Area.Screen") among the screens of the program, loaded on the row with that key and shown over
''' the notice as the modules open their screens (Modulo_Animacoes.Abrir_Tela_Modulo).
''' </summary>
Public Class Acao_Interacao_Tela

    Private Shared ReadOnly Metodos_Carga As String() = {"Editar", "Carregar", "Abrir", "Localizar"}

    Public Shared Function Abrir_Manutencao(Tela_Raiz As UIElement, Tela_Em_Si As UIElement, Controlador As Object, Nome_Tela As String,
                                            Nome_Linha As String, Chave As Object, Campo_Chave As String, Substituir As Boolean,
                                            Linha As Object) As UIElement
        Dim Tipo = Localiza_Tela(Nome_Tela)
        If Tipo Is Nothing Then Throw New InvalidOperationException("A tela " & Nome_Tela & " não está disponível.")
        Dim Tela = DirectCast(Activator.CreateInstance(Tipo), UIElement)
        Carregar(Tela, If(Linha, Chave), Chave)
        Modulo_Animacoes.Abrir_Tela_Modulo(Tela_Em_Si, Tela, Substituir, Tela_Raiz, False)
        Return Tela
    End Function

    ''' <summary>The screen class named Nome_Tela ("Area.Screen": the class Screen) among the loaded screens.</summary>
    Public Shared Function Localiza_Tela(Nome_Tela As String) As Type
        Dim Nome = Nome_Tela.Split("."c).Last()
        For Each Montagem In AppDomain.CurrentDomain.GetAssemblies()
            If Montagem.IsDynamic Then Continue For
            Dim Tipos As Type()
            Try
                Tipos = Montagem.GetTypes()
            Catch ex As ReflectionTypeLoadException
                Tipos = ex.Types.Where(Function(T) T IsNot Nothing).ToArray()
            End Try
            Dim Tipo = Tipos.FirstOrDefault(Function(T) T.Name = Nome AndAlso GetType(UIElement).IsAssignableFrom(T) AndAlso Not T.IsAbstract AndAlso T.GetConstructor(Type.EmptyTypes) IsNot Nothing)
            If Tipo IsNot Nothing Then Return Tipo
        Next
        Return Nothing
    End Function

    ''' <summary>Loads the row into the screen through its first load method that takes the row or its key.</summary>
    Private Shared Sub Carregar(Tela As Object, Linha As Object, Chave As Object)
        For Each Nome In Metodos_Carga
            For Each Metodo In Tela.GetType().GetMethods(BindingFlags.Public Or BindingFlags.Instance).Where(Function(M) M.Name = Nome)
                Dim Parametros = Metodo.GetParameters()
                If Parametros.Length = 0 OrElse Parametros.Skip(1).Any(Function(P) Not P.IsOptional) Then Continue For
                Dim Valor = If(Linha IsNot Nothing AndAlso Parametros(0).ParameterType.IsInstanceOfType(Linha), Linha, Chave)
                Dim Argumento As Object
                Try
                    Argumento = If(Parametros(0).ParameterType Is GetType(Object), Valor, Convert.ChangeType(Valor, Parametros(0).ParameterType))
                Catch
                    Continue For
                End Try
                Dim Argumentos = {Argumento}.Concat(Parametros.Skip(1).Select(Function(P) P.DefaultValue)).ToArray()
                Metodo.Invoke(Tela, Argumentos)
                Exit Sub
            Next
        Next
    End Sub

End Class
