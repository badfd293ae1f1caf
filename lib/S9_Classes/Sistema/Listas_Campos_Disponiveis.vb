Imports JaltaRio_Funcoes
Imports S9_Ambiente.Enumerador.Layout_Configuravel
Imports S9_Classe_Dados

''' <summary>
''' The database fields each kind of configurable layout can print, grouped by the table they come
''' from: a document prints its header, customer, items and branch; a label its product; a receipt
''' its account. Each column of those tables is offered as a field.
''' </summary>
Public Class Listas_Campos_Disponiveis

    Public Enum Enum_Orientacao
        Normal
        Deitado
    End Enum

    ''' <summary>The tables whose columns a layout of the kind prints, in the order they are offered.</summary>
    Public Shared Function Tabelas(Tipo As Enum_Tipos_Layout) As Type()
        Select Case Tipo
            Case Enum_Tipos_Layout.Etiquetas, Enum_Tipos_Layout.Etiqueta_Pre_Cadastrada
                Return {GetType(Prod_Serv)}
            Case Enum_Tipos_Layout.Etiqueta_Nota_Fiscal
                Return {GetType(Movimento), GetType(Cli_For)}
            Case Enum_Tipos_Layout.Transportadora, Enum_Tipos_Layout.Transportadora_Em_Massa
                Return {GetType(Cli_For), GetType(Filiais)}
            Case Enum_Tipos_Layout.Recibo, Enum_Tipos_Layout.Recibo_PIMACO, Enum_Tipos_Layout.Carne_PIMACO
                Return {GetType(Financeiro_Contas), GetType(Cli_For), GetType(Filiais)}
            Case Enum_Tipos_Layout.Requisicao
                Return {GetType(Movimento), GetType(Movimento_Prod_Serv), GetType(Funcionarios)}
            Case Else
                Return {GetType(Movimento), GetType(Cli_For), GetType(Movimento_Prod_Serv), GetType(Filiais)}
        End Select
    End Function

    ''' <summary>The groups of fields of the kind (one per table), as the field combo lists them.</summary>
    Public Shared Function Grupos(Tipo As Enum_Tipos_Layout) As List(Of Enum_Combo)
        Return (From T In Tabelas(Tipo) Select New Enum_Combo With {.Codigo = T.Name, .Nome = T.Name.Replace("_", " "), .Valor = T.Name}).ToList()
    End Function

    ''' <summary>The fields of one group (table) of the kind; every group when Grupo is blank.</summary>
    Public Shared Function Campos(Tipo As Enum_Tipos_Layout, Optional Grupo As String = "") As List(Of Classe_Item_Layout)
        Dim Lista As New List(Of Classe_Item_Layout)
        For Each Tabela In Tabelas(Tipo)
            If Not String.IsNullOrWhiteSpace(Grupo) AndAlso Not String.Equals(Tabela.Name, Grupo.Replace(" ", "_"), StringComparison.OrdinalIgnoreCase) Then Continue For
            For Each Propriedade In Tabela.GetProperties()
                If Propriedade.Name = "Ordem" OrElse Not Propriedade.CanWrite Then Continue For
                Dim Tipo_Valor = If(Nullable.GetUnderlyingType(Propriedade.PropertyType), Propriedade.PropertyType)
                Dim Largura As Integer
                If Tipo_Valor Is GetType(String) Then
                    Largura = 40
                ElseIf Tipo_Valor Is GetType(Date) Then
                    Largura = 20
                ElseIf Tipo_Valor Is GetType(Boolean) Then
                    Largura = 5
                ElseIf Tipo_Valor.IsPrimitive OrElse Tipo_Valor Is GetType(Decimal) Then
                    Largura = 15
                Else
                    Continue For
                End If
                Lista.Add(New Classe_Item_Layout With {.Campo_Nome = Propriedade.Name.Replace("_", " "),
                                                       .Tabela_Banco = Tabela.Name,
                                                       .Campo_Banco = Propriedade.Name,
                                                       .Grupo_Layout = Tabela.Name,
                                                       .Largura = Largura,
                                                       .Tipo_Campo = CStr(Ex_Enumeradores.Ler_Codigo(Classe_Layout_Impressao.Tipos_Campo.Campo_Banco))})
            Next
        Next
        Return Lista
    End Function

End Class
