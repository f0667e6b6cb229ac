''' <summary>
''' Carries one record as public auto-implemented properties with no methods or checks: TPTERC is a
''' Short, DBTS a Byte array and every other field a String, so unset values stay Nothing or 0.
''' </summary>
Public Class MORADAS
    Public Property TPTERC() As Short
    Public Property TERCEIRO() As String
    Public Property TPMORADA() As String
    Public Property CONTACTO() As String
    Public Property MORADA() As String
    Public Property LOCAL() As String
    Public Property CDPOSTAL() As String
    Public Property TELEF() As String
    Public Property FAX() As String
    Public Property TELEX() As String
    Public Property PAÍS() As String
    Public Property DESCR() As String
    Public Property CDMORADA() As String
    Public Property CODEAN() As String
    Public Property MORADA2() As String
    Public Property DBTS() As Byte()
End Class
