''' <summary>
''' Carries one record as public auto-implemented properties with no methods or checks: four
''' numbered FMTIMP strings, several Short fields and a Byte array in DBTS; unset strings stay
''' Nothing and Shorts 0.
''' </summary>
Public Class MODOPGT
    Public Property CODIGO() As String
    Public Property DESCR() As String
    Public Property FMTIMP1() As String
    Public Property FMTIMP2() As String
    Public Property FMTIMP3() As String
    Public Property FMTIMP4() As String
    Public Property CONTVLR() As Short
    Public Property DESPBNC() As Short
    Public Property JUROS() As Short
    Public Property LANCBNC() As Short
    Public Property BNCDEST() As Short
    Public Property DOCBAN() As String
    Public Property DOCBAF() As String
    Public Property LISTANEGRA() As Short
    Public Property DBTS() As Byte()
    Public Property TIPOSAFT() As Short
End Class
