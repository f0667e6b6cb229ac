' A plain record of auto-properties with no logic, shaped like FAMILIA but without the GRUPO
' field.
Imports System

Partial Public Class GRUPOS
    Public Property COD As String
    Public Property DESCR As String
    Public Property CODWEB As String
    Public Property DESCRWEB As String
    Public Property WEB As Short
    Public Property DBTS As Byte()
    Public Property PRODUCTCATEGORYCODE As Short

End Class
