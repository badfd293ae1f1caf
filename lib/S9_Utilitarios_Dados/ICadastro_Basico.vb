''' <summary>
''' The table a basic register (UC_Cadastro_Basico_Inativo) edits: its rows, a new row with the
''' next code, and saving.
''' </summary>
Public Interface ICadastro_Basico

    ReadOnly Property Campo_Chave As String
    ReadOnly Property Campo_Detalhe As String

    ''' <summary>Every row of the table (meeting the detail's filter), ordered by code.</summary>
    Function Listar_Cadastro() As IList

    ''' <summary>A new row; with Proximo_Codigo it carries the next free numeric code.</summary>
    Function Nova_Linha_Cadastro(Proximo_Codigo As Boolean) As Object

    ''' <summary>Saves the rows given (new ones are inserted).</summary>
    Sub Gravar_Cadastro(Linhas As IEnumerable)

    ''' <summary>Makes the row the chosen one.</summary>
    Sub Escolher_Linha(Linha As Object)

End Interface
