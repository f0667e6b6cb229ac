' A plain record of auto-properties with no logic, carrying its own COD along with a GRUPO code
' string.
Imports System

Partial Public Class FAMILIA
    Public Property COD As String
    Public Property DESCR As String
    Public Property GRUPO As String
    Public Property CODWEB As String
    Public Property DESCRWEB As String
    Public Property WEB As Short
    ''' <summary>
    ''' This byte array stays Nothing until it is assigned.
    ''' </summary>
    Public Property DBTS As Byte()
    Public Property PRODUCTCATEGORYCODE As Short

End Class
