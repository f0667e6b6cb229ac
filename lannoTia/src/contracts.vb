' Declares a WCF service contract for reading product families and commercial documents,
' inserting, updating and extending documents, and listing a process's document keys, plus a
' serializable car-condition enum.
Imports System.ServiceModel
Imports System.Runtime.Serialization

<ServiceContract()>
Public Interface INextApi

    <OperationContract()>
    Function FamiliasGet(ByVal Empresa As String) As EGRFamilias

    <OperationContract()>
    Function DocumentoGet(ByVal Empresa As String, ByVal Tipo As String, ByVal Numero As Int64, Serie As Int16, Ano As Int16) As EGRDocumentoComercial

    ''' <summary>
    ''' Doc is passed ByRef, so WCF sends it with the request and returns its changed state to the
    ''' caller alongside the result.
    ''' </summary>
    <OperationContract()>
    Function DocumentoIns(ByVal Empresa As String, ByRef Doc As EGRDocumentoComercial) As EGRResult


    <OperationContract()>
    Function DocumentoInsEx(ByVal Empresa As String, ByRef Doc As EGRDocumentoComercial, linhas As String) As EGRResult

    <OperationContract()>
    Function DocumentoUpd(ByVal Empresa As String, ByRef Doc As EGRDocumentoComercial) As EGRResult

    <OperationContract()>
    Function DocumentoAlocar() As EGRDocumentoComercial

    <OperationContract()>
    Function DocumentoAlocarLinha() As EGRDocumentoComercialLin

    <OperationContract()>
    Function DocumentoAdicionarLinha(ByRef Doc As EGRDocumentoComercial, ln As EGRDocumentoComercialLin) As EGRResult


    <OperationContract()>
    Function DocumentosDoProcessoGet(Empresa As String, Processo As String) As EGRDocNextKeys

End Interface

''' <summary>
''' Serialized under the contract name CarCondition; only EnumMember-marked values belong to it, so
''' Broken and Stolen lie outside the data contract.
''' </summary>
<DataContract(Name:="CarCondition")>
Public Enum CarConditionEnum

    <EnumMember>
    NewCar
    <EnumMember>
    Used
    <EnumMember>
    Rental
    Broken
    Stolen

End Enum
