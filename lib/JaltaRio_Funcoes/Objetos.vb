Imports System.Reflection

''' <summary>
''' Copies the values of an object's public properties into the same-named writable properties of
''' another object.
''' </summary>
Public Module Objetos

    ''' <summary>
    ''' Copies every readable public property of Origem into the same-named writable property of
    ''' Destino when the value fits its type. Ignorar names properties left out; Somente, when given,
    ''' names the only ones copied. With Ignorar_Erros a property that cannot be set is skipped;
    ''' otherwise its error is raised.
    ''' </summary>
    Public Sub Transfere_Dados(Of TOrigem, TDestino)(Origem As TOrigem, Destino As TDestino, Optional Ignorar As String() = Nothing, Optional Somente As String() = Nothing, Optional Ignorar_Erros As Boolean = False)
        Transfere_Dados(CObj(Origem), CObj(Destino), Ignorar, Somente, Ignorar_Erros)
    End Sub

    Public Sub Transfere_Dados(Origem As Object, Destino As Object, Optional Ignorar As String() = Nothing, Optional Somente As String() = Nothing, Optional Ignorar_Erros As Boolean = False)
        If Origem Is Nothing OrElse Destino Is Nothing Then Exit Sub

        Dim Tipo_Destino As Type = Destino.GetType()
        For Each P_Origem As PropertyInfo In Origem.GetType().GetProperties(BindingFlags.Public Or BindingFlags.Instance)
            If Not P_Origem.CanRead OrElse P_Origem.GetIndexParameters().Length > 0 Then Continue For
            If Ignorar IsNot Nothing AndAlso Ignorar.Contains(P_Origem.Name, StringComparer.OrdinalIgnoreCase) Then Continue For
            If Somente IsNot Nothing AndAlso Not Somente.Contains(P_Origem.Name, StringComparer.OrdinalIgnoreCase) Then Continue For

            Dim P_Destino As PropertyInfo = Nothing
            Try
                P_Destino = Tipo_Destino.GetProperty(P_Origem.Name, BindingFlags.Public Or BindingFlags.Instance)
            Catch ex As AmbiguousMatchException
                P_Destino = Tipo_Destino.GetProperties().FirstOrDefault(Function(P) P.Name = P_Origem.Name AndAlso P.DeclaringType Is Tipo_Destino)
            End Try
            If P_Destino Is Nothing OrElse Not P_Destino.CanWrite OrElse P_Destino.GetSetMethod() Is Nothing OrElse P_Destino.GetIndexParameters().Length > 0 Then Continue For

            Try
                Dim Valor As Object = P_Origem.GetValue(Origem, Nothing)
                If Valor Is Nothing Then
                    ' Nothing fits only a reference or nullable target.
                    If P_Destino.PropertyType.IsValueType AndAlso Nullable.GetUnderlyingType(P_Destino.PropertyType) Is Nothing Then Continue For
                ElseIf Not P_Destino.PropertyType.IsInstanceOfType(Valor) Then
                    Dim Tipo_Alvo = If(Nullable.GetUnderlyingType(P_Destino.PropertyType), P_Destino.PropertyType)
                    If Not (TypeOf Valor Is IConvertible AndAlso GetType(IConvertible).IsAssignableFrom(Tipo_Alvo)) Then Continue For
                    Valor = If(Tipo_Alvo.IsEnum, [Enum].ToObject(Tipo_Alvo, Valor), Convert.ChangeType(Valor, Tipo_Alvo))
                End If
                P_Destino.SetValue(Destino, Valor, Nothing)
            Catch ex As Exception When Ignorar_Erros
            End Try
        Next
    End Sub

End Module
