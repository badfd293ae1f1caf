#Region " Imports "

Option Strict On
Option Explicit On
Option Infer On

Imports System.IO.IsolatedStorage
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Telas.UC_Movimento_Item_Itens_Adicionar
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados
Imports S9_Classe_Dados.Util.FuncoesCorpoDocumento
Imports S9_Funcoes

#End Region

Partial Public Class UC_Contagem_Produtos


End Class
