' Turns the values bound to a transfer record into the text shown in the effect-transfer tab, with
' the Item_Aba property set in XAML choosing which branch runs. Status and type codes become
' enumerator names, and the status text gets a phrase built from the other bound values. The
' origin comes from the current branch. Destination and person names are looked up in the database
' through a context that each call opens and disposes. Conversion is one-way.
Imports System.Windows
Imports System.Windows.Data
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports JaltaRio_Funcoes

#Region "Interface IMultiValueConverter para aba efetivar transferência"

Public Class Converter_Dados_Aba_Efetivar_Transferencia
    Implements IMultiValueConverter

#Region "Propriedades"

    ''' <summary>
    ''' Selects the Select Case branch in Convert; any value not listed there yields an empty
    ''' string.
    ''' </summary>
    Public Property Item_Aba As String

#End Region

    ''' <summary>
    ''' Convert os dados e retorna para o XAML
    ''' </summary>
    ''' <param name="values">Valores a serem convertidos</param>
    ''' <param name="targetType"></param>
    ''' <param name="parameter"></param>
    ''' <param name="culture"></param>
    ''' <returns>String com o valor para ser exibido na tela</returns>
    ''' <remarks></remarks>
    Public Function Convert(ByVal values() As Object,
                            ByVal targetType As System.Type,
                            ByVal parameter As Object,
                            ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert

        Dim nome_string As String

        nome_string = String.Empty

        ' If any binding is not yet resolved, this returns empty text before any values(n) index
        ' is read.
        If values.Contains(DependencyProperty.UnsetValue) Then

            Return ""

        End If

        Select Case Me.Item_Aba

            Case "Situacao"

                ' values(0) holds the status code, mapped to its enumerator name; the phrases
                ' below are appended to it.
                nome_string = Ex_Enumeradores.Ler_Nome(Ex_Enumeradores.Ler_Item(Of Enumerador.Situacao_Transferencia, String)(CStr(values(0))))


                ' A null values(3) marks the transfer as not yet effected, whatever the other
                ' values are.
                If values(3) Is Nothing Then

                    nome_string += ": Falta efetivar a transferência"

                Else

                    ' Cases "1" and "2" add text only when the status code is "C"; any other
                    ' values(1) adds nothing.
                    Select Case values(1)
                        Case "1"
                            If values(0) = "C" Then
                                nome_string += ": Estoque baixado na filial de origem e aumentado na filial de destino"
                            End If
                        Case "2"
                            If values(0) = "C" Then
                                nome_string += ": Gerado arquivo para transferência"
                            End If
                        Case "3"
                            ' For "3", only a value that parses as a date in values(2) counts as
                            ' confirmation; Nothing or text such as "abc" gives the unconfirmed
                            ' phrase.
                            If values(2) Is Nothing OrElse Not IsDate(values(2)) Then

                                nome_string += ": Estoque baixado da filial de origem mas não confirmado pela filial de destino"

                            Else

                                nome_string += ": Estoque baixado da filial de origem e confirmado pela filial de destino"

                            End If
                    End Select

                End If

            Case "Tipo"

                nome_string = Ex_Enumeradores.Ler_Nome(Ex_Enumeradores.Ler_Item(Of Enumerador.Tipo_Transferencia, String)(CStr(values(0))))

            Case "Origem"

                ' Ignores the bound values and always shows the current branch.
                nome_string = Ambiente.Filial_Atual.Instancia.Nome

            Case "Destino"

                Dim Ordem_Destino As Integer = values(0)
                Dim Contexto As S9DbContext
                ' A last value of "2" returns "N/A" without opening a database connection;
                ' values(0) has already been converted to Integer above.
                If values(values.Length - 1) = "2" Then
                    Return "N/A"
                End If
                Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)

                ' FirstOrDefault yields Nothing when no branch has that number, so Nothing is
                ' returned.
                nome_string = (From Filial_Destino In Contexto.Set(Of Filiais)
                               Where Filial_Destino.Ordem = Ordem_Destino
                               Select Filial_Destino.Nome).FirstOrDefault

                ' The context lives only for this lookup, so each conversion opens a new
                ' connection.
                Contexto.Dispose()
                Contexto = Nothing

            ' Both labels share one lookup, with values(0) as the employee number.
            Case "Criado_Por", "Confirmado_Por"

                'Tratando o Criado Por
                Dim Ordem_Pessoa_Criado As Integer = values(0)
                Dim Contexto As S9DbContext
                Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)

                ' Zero means no person: empty text, no query, although the context is already
                ' open.
                If Ordem_Pessoa_Criado = 0 Then
                    nome_string = ""
                Else
                    nome_string = (From Funcionario In Contexto.Set(Of Funcionarios)
                                   Where Funcionario.Ordem = Ordem_Pessoa_Criado
                                   Select Funcionario.Apelido).FirstOrDefault
                End If

                Contexto.Dispose()
                Contexto = Nothing

        End Select

        Return nome_string

    End Function

    ''' <summary>
    ''' Realiza o processo contrário ao Convert
    ''' </summary>
    ''' <param name="value">Valor a ser convertido</param>
    ''' <param name="targetTypes"></param>
    ''' <param name="parameter"></param>
    ''' <param name="culture"></param>
    ''' <returns>Array com o valor a ser salvo</returns>
    ''' <remarks></remarks>
    Public Function ConvertBack(ByVal value As Object,
                                ByVal targetTypes() As System.Type,
                                ByVal parameter As Object,
                                ByVal culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack

        ' ConvertBack returns Nothing, so these bindings are display-only.
        Return Nothing

    End Function

End Class

#End Region
