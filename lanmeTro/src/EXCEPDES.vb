' Holds one data record as auto-properties with no behaviour of its own: string codes, five
' numbered LIMITE, PERC and BONUS sets, two nullable dates, and Short-typed flags.
Imports System

Partial Public Class EXCEPDES
    Public Property GRUPO As String
    Public Property FAMILIA As String
    Public Property SUBFAM As String
    Public Property ARTIGO As String
    Public Property TIPOCALC As Short
    Public Property LIMITE1 As Decimal
    ''' <summary>
    ''' Each PERCn is a String while its LIMITEn partner is Decimal, so any numeric use of a PERC
    ''' value must parse it first.
    ''' </summary>
    Public Property PERC1 As String
    Public Property LIMITE2 As Decimal
    Public Property PERC2 As String
    Public Property LIMITE3 As Decimal
    Public Property PERC3 As String
    Public Property LIMITE4 As Decimal
    Public Property PERC4 As String
    Public Property LIMITE5 As Decimal
    Public Property PERC5 As String
    ''' <summary>
    ''' Both dates are Nullable(Of Date), so readers must handle Nothing.
    ''' </summary>
    Public Property DTFIM As Nullable(Of Date)
    Public Property DTINICIO As Nullable(Of Date)
    Public Property GRPCLI As String
    Public Property CLIENTE As String
    Public Property DESCCAB As Short
    Public Property DESCR As String
    Public Property ACTIVO As Short
    Public Property BONUS1 As Decimal
    Public Property BONUS2 As Decimal
    Public Property BONUS3 As Decimal
    Public Property BONUS4 As Decimal
    Public Property BONUS5 As Decimal

End Class
