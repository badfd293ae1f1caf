Imports S9_Classes
Imports System.Windows.Controls

''' <summary>
''' Only fixes the controller and screen types; every member comes from the non-generic base.
''' </summary>
Partial Public Class UC_Movimento_Busca_Conteudo_Adicional(Of Tipo_Controlador As {New, S9_Classe_Dados.IClasse_Dados_Busca_Simples, Classe_Movimento}, _
                                                     Tipo_Tela As {New, ITela_Edicao_Local, UserControl})
    Inherits UC_Movimento_Busca_Conteudo_Adicional

End Class
