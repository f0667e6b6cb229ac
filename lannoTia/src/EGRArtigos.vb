''' <summary>
''' Data contracts for article, family and price results. Each class is marked DataContract, so a
''' DataContractSerializer writes only the members tagged DataMember, and each class inherits
''' EGRResult. EGRArtigos and EGRFamilias wrap lists of EGRArtigo and EGRFamilia items, and
''' EGRArtigoPvp carries a single price. None of the classes has logic, and the StringLength limits
''' are only metadata: they are enforced only where a validator reads data annotations.
''' </summary>
<Runtime.Serialization.DataContract()>
Public Class EGRArtigo
    Inherits EGRResult
    ''' <summary>
    ''' Codigo allows up to 15 characters, but the serializer does not check this. A 20-character
    ''' code still serializes unless it is validated first.
    ''' </summary>
    <Runtime.Serialization.DataMember()> <ComponentModel.DataAnnotations.StringLength(15)> Public Property Codigo As String
    ''' <summary>
    ''' Familia has the same 6-character limit as EGRFamilia.Codigo, and FamiliaDescr below has the
    ''' same 80-character limit as EGRFamilia.Nome. An article's family fields can therefore hold a
    ''' family record's code and name unchanged.
    ''' </summary>
    <Runtime.Serialization.DataMember()> <ComponentModel.DataAnnotations.StringLength(6)> Public Property Familia As String
    <Runtime.Serialization.DataMember()> <ComponentModel.DataAnnotations.StringLength(80)> Public Property FamiliaDescr As String
    <Runtime.Serialization.DataMember()> <ComponentModel.DataAnnotations.StringLength(50)> Public Property Dimensao As String
    <Runtime.Serialization.DataMember()> <ComponentModel.DataAnnotations.StringLength(50)> Public Property Medida As String
    <Runtime.Serialization.DataMember()> <ComponentModel.DataAnnotations.StringLength(50)> Public Property ICIV As String
    <Runtime.Serialization.DataMember()> <ComponentModel.DataAnnotations.StringLength(50)> Public Property XL As String
    <Runtime.Serialization.DataMember()> <ComponentModel.DataAnnotations.StringLength(50)> Public Property Jante As String
    <Runtime.Serialization.DataMember()> <ComponentModel.DataAnnotations.StringLength(50)> Public Property RunFlat As String
    <Runtime.Serialization.DataMember()> <ComponentModel.DataAnnotations.StringLength(50)> Public Property Foto As String
    <Runtime.Serialization.DataMember()> <ComponentModel.DataAnnotations.StringLength(80)> Public Property Info As String
    <Runtime.Serialization.DataMember()> <ComponentModel.DataAnnotations.StringLength(50)> Public Property Piso As String
    <Runtime.Serialization.DataMember()> <ComponentModel.DataAnnotations.StringLength(50)> Public Property Oe As String
    ''' <summary>
    ''' Stock is a Double, so it can hold fractional quantities such as 2.5.
    ''' </summary>
    <Runtime.Serialization.DataMember()> Public Property Stock As Double
    <Runtime.Serialization.DataMember()> Public Property Preco As Double
    <Runtime.Serialization.DataMember()> <ComponentModel.DataAnnotations.StringLength(50)> Public Property EtqCombustivel As String
    <Runtime.Serialization.DataMember()> <ComponentModel.DataAnnotations.StringLength(50)> Public Property EtqChuva As String
    <Runtime.Serialization.DataMember()> <ComponentModel.DataAnnotations.StringLength(50)> Public Property EtqRuidoDec As String
    ''' <summary>
    ''' EtqRuidoOnd is an Int16, limited to -32768 through 32767, unlike the string-typed label
    ''' fields around it.
    ''' </summary>
    <Runtime.Serialization.DataMember()> Public Property EtqRuidoOnd As Int16
    <Runtime.Serialization.DataMember()> <ComponentModel.DataAnnotations.StringLength(50)> Public Property Tabela As String
    ''' <summary>
    ''' EcoTaxa is nullable, so Nothing can be told apart from a tax of 0.
    ''' </summary>
    <Runtime.Serialization.DataMember()> Public Property EcoTaxa As Double?
    <Runtime.Serialization.DataMember()> <ComponentModel.DataAnnotations.StringLength(50)> Public Property Novo As String
    <Runtime.Serialization.DataMember()> <ComponentModel.DataAnnotations.StringLength(50)> Public Property Promo As String

End Class

<Runtime.Serialization.DataContract()>
Public Class EGRArtigos
    Inherits EGRResult
    ''' <summary>
    ''' Artigos is a public field, not a property, and DataMember serializes it all the same. No
    ''' list is created here, so it is Nothing until it is assigned.
    ''' </summary>
    <Runtime.Serialization.DataMember()> Public Artigos As List(Of EGRArtigo)


End Class

<Runtime.Serialization.DataContract()>
Public Class EGRFamilia
    Inherits EGRResult
    <Runtime.Serialization.DataMember()> <ComponentModel.DataAnnotations.StringLength(6)> Public Property Codigo As String
    <Runtime.Serialization.DataMember()> <ComponentModel.DataAnnotations.StringLength(80)> Public Property Nome As String
    <Runtime.Serialization.DataMember()> <ComponentModel.DataAnnotations.StringLength(10)> Public Property Grupo As String
End Class

<Runtime.Serialization.DataContract()>
Public Class EGRFamilias
    Inherits EGRResult
    ''' <summary>
    ''' This has the same shape as Artigos: a field holding EGRFamilia items that is Nothing until
    ''' it is assigned.
    ''' </summary>
    <Runtime.Serialization.DataMember()> Public Familias As List(Of EGRFamilia)

End Class

<Runtime.Serialization.DataContract()>
Public Class EGRArtigoPvp
    Inherits EGRResult
    ''' <summary>
    ''' Pvp is the only value this result adds to what it inherits.
    ''' </summary>
    <Runtime.Serialization.DataMember()> Public Property Pvp As Double


End Class
