' Header of a commercial document as a data contract: identification (Tipo, Serie, Ano, Numero,
' Sector), third party, unloading address, totals and status flags. Unlike the EGR result classes,
' it does not inherit EGRResult. It has no logic, and its StringLength limits apply only when data
' annotations are validated.
Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization

<DataContract()>
Public Class EGRDocumentoComercialCab

    <DataMember()> Public Property Ano As Short
    <DataMember()> Public Property Anulado As Boolean
    ''' <summary>
    ''' Data and DescargaData are strings, not dates. Their format is whatever the producer writes,
    ''' and the type does not parse or check it.
    ''' </summary>
    <DataMember()> Public Property Data As String
    <DataMember(), StringLength(20)> Public Property DescargaCodPostal As String
    <DataMember()> Public Property DescargaData As String
    <DataMember(), StringLength(80)> Public Property DescargaLocalidade As String
    <DataMember(), StringLength(100)> Public Property DescargaMorada As String
    ''' <summary>
    ''' DescargaPais, Tipo, Sector and RegimeIva each allow at most 3 characters.
    ''' </summary>
    <DataMember(), StringLength(3)> Public Property DescargaPais As String
    <DataMember(), StringLength(20)> Public Property Matricula As String
    <DataMember()> Public Property Numero As Integer
    <DataMember(), StringLength(3)> Public Property Tipo As String
    <DataMember(), StringLength(3)> Public Property Sector As String
    <DataMember()> Public Property Serie As Short
    <DataMember(), StringLength(15)> Public Property Terceiro As String
    ''' <summary>
    ''' The discount and total amounts are independent Doubles. Nothing here computes TotalDocumento
    ''' from the others, so each one must be set explicitly.
    ''' </summary>
    <DataMember()> Public Property DescontoCab As Double
    <DataMember()> Public Property DescontosLinha As Double
    <DataMember()> Public Property TotalIVA As Double
    <DataMember()> Public Property TotalMercadoria As Double
    <DataMember()> Public Property TotalOutros As Double
    <DataMember()> Public Property TotalDocumento As Double
    <DataMember(), StringLength(3)> Public Property RegimeIva As String
    <DataMember()> Public Property IvaIncluido As Boolean
    <DataMember()> Public Property Liquidado As Boolean
    <DataMember(), StringLength(6)> Public Property Observacoes As String
    <DataMember(), StringLength(30)> Public Property Processo As String

End Class
