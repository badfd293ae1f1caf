Imports System.IO
Imports System.Reflection
Imports System.Xml.Linq

Namespace Extensoes

    ''' <summary>
    ''' Keeps a controller's state in a file while its screen is left: the values of its plain read/write properties
    ''' (texts, numbers, dates, flags) and, the same way, those of the controllers of this library it holds.
    ''' </summary>
    Public Module Extensoes_Serializacao

        Public Sub Serializar_Objeto(Objeto As Object, Caminho As String)
            Directory.CreateDirectory(Path.GetDirectoryName(Caminho))
            Elemento(Objeto, "Estado").Save(Caminho)
        End Sub

        ''' <summary>Gives the controller the values kept in the file (none when there is no file).</summary>
        Public Sub Desserealizar_Controlador(Objeto As Object, Caminho As String)
            If Not File.Exists(Caminho) Then Exit Sub
            Ler(Objeto, XElement.Load(Caminho))
        End Sub

        Private Function Simples(Tipo As Type) As Boolean
            Tipo = If(Nullable.GetUnderlyingType(Tipo), Tipo)
            Return Tipo.IsPrimitive OrElse Tipo.IsEnum OrElse Tipo Is GetType(String) OrElse Tipo Is GetType(Decimal) OrElse Tipo Is GetType(Date)
        End Function

        Private Function Propriedades(Objeto As Object) As IEnumerable(Of PropertyInfo)
            Return Objeto.GetType().GetProperties(BindingFlags.Public Or BindingFlags.Instance).Where(Function(P) P.CanRead AndAlso P.GetIndexParameters().Length = 0)
        End Function

        Private Function Elemento(Objeto As Object, Nome As String) As XElement
            Dim Raiz As New XElement(Nome)
            For Each P In Propriedades(Objeto)
                If Simples(P.PropertyType) AndAlso P.CanWrite Then
                    Dim Valor = P.GetValue(Objeto)
                    If Valor IsNot Nothing Then Raiz.Add(New XElement(P.Name, Convert.ToString(Valor, Globalization.CultureInfo.InvariantCulture)))
                ElseIf Not P.CanWrite AndAlso P.PropertyType.Assembly Is GetType(Extensoes_Serializacao).Assembly AndAlso Not P.PropertyType.IsValueType Then
                    Dim Valor = P.GetValue(Objeto)
                    If Valor IsNot Nothing Then Raiz.Add(Elemento(Valor, P.Name))
                End If
            Next
            Return Raiz
        End Function

        Private Sub Ler(Objeto As Object, Raiz As XElement)
            For Each P In Propriedades(Objeto)
                Dim No = Raiz.Element(P.Name)
                If No Is Nothing Then Continue For
                If Simples(P.PropertyType) AndAlso P.CanWrite Then
                    Dim Tipo = If(Nullable.GetUnderlyingType(P.PropertyType), P.PropertyType)
                    P.SetValue(Objeto, If(Tipo.IsEnum, [Enum].Parse(Tipo, No.Value), Convert.ChangeType(No.Value, Tipo, Globalization.CultureInfo.InvariantCulture)))
                ElseIf Not P.CanWrite Then
                    Dim Valor = P.GetValue(Objeto)
                    If Valor IsNot Nothing Then Ler(Valor, No)
                End If
            Next
        End Sub

    End Module

End Namespace
