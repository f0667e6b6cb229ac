Imports System.Runtime.Serialization

''' <summary>
''' The keys of a process's documents, in year, type, series and number order.
''' </summary>
<DataContract()>
Public Class EGRDocNextKeys
    Inherits EGRResult
    <DataMember()> Public Docs As List(Of EGRDocNextKey)
End Class

<DataContract()>
Public Class EGRDocNextKey
    <DataMember()> Public Property Ano As Short
    <DataMember()> Public Property Numero As Integer
    <DataMember()> Public Property Serie As String
    <DataMember()> Public Property Tipo As String
End Class
