' Pairs a Cab object with a Lns list of lines for data-contract serialization; Lns stays Nothing
' until assigned.
Imports System.Runtime.Serialization

<DataContract()>
Public Class EGRDocumentoComercial
    Inherits EGRResult

    <DataMember()>
    Public Cab As EGRDocumentoComercialCab

    <DataMember()>
    Public Lns As List(Of EGRDocumentoComercialLin)

    Public Sub New()
    End Sub

End Class
