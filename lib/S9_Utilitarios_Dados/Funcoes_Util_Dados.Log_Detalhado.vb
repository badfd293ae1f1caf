Imports System.Data.Entity.Infrastructure
Imports System.Globalization
Imports System.Reflection

Partial Public Module Funcoes_Util_Dados

    ''' <summary>
    ''' The detailed log of a record edit: the values before the edit are registered, and after
    ''' saving, each compared field whose value changed is written to the log with its old and new
    ''' value.
    ''' </summary>
    Public Class Log_Detalhado

        ''' <summary>
        ''' A field to compare: its property name and the name the log shows for it.
        ''' </summary>
        Public Class Classe_Detalhe_Valores_Comparar_Log
            Public Property Nome_Campo_Comparar As String
            Public Property Nome_Campo_Apresentar As String
        End Class

        Private _Linha As Object
        Private ReadOnly _Valores_Antigos As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>
        ''' Keeps the row and its values before the edit: the values loaded from the database when the
        ''' change tracker follows the row, otherwise the row's current values.
        ''' </summary>
        Public Sub Registrar_Valores_Antigos(Of T As Class)(Linha As T, Optional Rastreador As DbChangeTracker = Nothing)
            _Linha = Linha
            _Valores_Antigos.Clear()
            If Linha Is Nothing Then Exit Sub

            Dim Entrada As DbEntityEntry = Nothing
            If Rastreador IsNot Nothing Then
                Entrada = Rastreador.Entries().FirstOrDefault(Function(E) E.Entity Is Linha)
            End If

            If Entrada IsNot Nothing AndAlso Entrada.State <> System.Data.Entity.EntityState.Added AndAlso Entrada.State <> System.Data.Entity.EntityState.Detached Then
                For Each Nome In Entrada.OriginalValues.PropertyNames
                    _Valores_Antigos(Nome) = Entrada.OriginalValues(Nome)
                Next
            Else
                For Each P In Propriedades(Linha)
                    _Valores_Antigos(P.Name) = P.GetValue(Linha, Nothing)
                Next
            End If
        End Sub

        Private Shared Function Propriedades(Linha As Object) As IEnumerable(Of PropertyInfo)
            Return Linha.GetType().GetProperties(BindingFlags.Public Or BindingFlags.Instance).
                Where(Function(P) P.CanRead AndAlso P.GetIndexParameters().Length = 0 AndAlso Tipo_Simples(P.PropertyType))
        End Function

        Private Shared Function Tipo_Simples(Tipo As Type) As Boolean
            Tipo = If(Nullable.GetUnderlyingType(Tipo), Tipo)
            Return Tipo.IsPrimitive OrElse Tipo.IsEnum OrElse Tipo Is GetType(String) OrElse Tipo Is GetType(Decimal) OrElse Tipo Is GetType(Date) OrElse Tipo Is GetType(TimeSpan) OrElse Tipo Is GetType(Guid)
        End Function

        ''' <summary>
        ''' For each compared field whose value differs from the registered one, "Name: de 'old'
        ''' para 'new'". Fields the row does not have are skipped.
        ''' </summary>
        Public Function Descrever_Alteracoes(Campos As IEnumerable(Of Classe_Detalhe_Valores_Comparar_Log)) As List(Of String)
            Dim Alteracoes As New List(Of String)
            If _Linha Is Nothing OrElse Campos Is Nothing Then Return Alteracoes

            For Each Campo In Campos
                If Campo Is Nothing OrElse String.IsNullOrEmpty(Campo.Nome_Campo_Comparar) Then Continue For
                Dim P = _Linha.GetType().GetProperty(Campo.Nome_Campo_Comparar)
                If P Is Nothing Then Continue For

                Dim Antigo As Object = Nothing
                _Valores_Antigos.TryGetValue(Campo.Nome_Campo_Comparar, Antigo)
                Dim Novo As Object = P.GetValue(_Linha, Nothing)

                If Texto(Antigo) <> Texto(Novo) Then
                    Dim Nome = If(String.IsNullOrEmpty(Campo.Nome_Campo_Apresentar), Campo.Nome_Campo_Comparar, Campo.Nome_Campo_Apresentar)
                    Alteracoes.Add(String.Format("{0}: de '{1}' para '{2}'", Nome, Texto(Antigo), Texto(Novo)))
                End If
            Next
            Return Alteracoes
        End Function

        Private Shared Function Texto(Valor As Object) As String
            If Valor Is Nothing OrElse TypeOf Valor Is DBNull Then Return ""
            If TypeOf Valor Is Boolean Then Return If(CBool(Valor), "Sim", "Não")
            If TypeOf Valor Is Date Then
                Dim D = CDate(Valor)
                Return If(D.TimeOfDay = TimeSpan.Zero, D.ToString("dd/MM/yyyy"), D.ToString("dd/MM/yyyy HH:mm:ss"))
            End If
            Return Convert.ToString(Valor, New CultureInfo("pt-BR")).Trim()
        End Function

        ''' <summary>
        ''' Writes one log entry listing the changed fields (none changed writes nothing).
        ''' Complemento names the record (e.g. " Registro 12").
        ''' </summary>
        Public Sub Gravar_Log_Detalhado(Modulo As Modulo_Log, Origem_Acao As Object, Valores_Verificar As IEnumerable(Of Classe_Detalhe_Valores_Comparar_Log), Optional Complemento As String = "")
            Dim Alteracoes = Descrever_Alteracoes(Valores_Verificar)
            If Alteracoes.Count = 0 Then Exit Sub

            Gravar_Log(Modulo, Origem_Acao, Tipo_Log.Alteracao, Nivel_Log.Detalhado,
                       "Alterou" & Complemento & ": " & String.Join("; ", Alteracoes), 0, 0, Complemento.Trim())
        End Sub

    End Class

End Module
