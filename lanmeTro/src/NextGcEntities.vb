' Entity Framework context that gives queries over the business tables through typed sets and
' calls named database functions through the underlying ObjectContext. It is meant to run against
' an existing model, never one built from the classes, as the OnModelCreating override enforces.
' Each function wrapper turns its arguments into ObjectParameter values, mapping a missing
' argument to a typed null, and passes them to ExecuteFunction by function name.
Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure
Imports System.Data.Objects

Public Class NextGcEntities
    Inherits DbContext

    ''' <summary>
    ''' The string goes straight to DbContext, so it can be a full connection string or a "name="
    ''' lookup into the configuration file.
    ''' </summary>
    Public Sub New(ByVal Connstr As String)
        MyBase.New(Connstr)

    End Sub
    Public Sub New()
        ' Resolves the connection string named NextGcEntities from the application configuration.
        MyBase.New("name=NextGcEntities")

    End Sub

    ''' <summary>
    ''' Entity Framework only calls this when it would build the model from the classes, so throwing
    ''' stops that and forces use of the mapped model metadata.
    ''' </summary>
    Protected Overrides Sub OnModelCreating(modelBuilder As DbModelBuilder)
        Throw New UnintentionalCodeFirstException()
    End Sub

    ''' <summary>
    ''' Each set maps to one entity in the model, and LINQ over it is translated to SQL against that
    ''' table.
    ''' </summary>
    Public Property ARMAZENS As DbSet(Of lanmeTro.ARMAZENS)

    Public Property ARTARM As DbSet(Of lanmeTro.ARTARM)

    Public Property ARTIGOS As DbSet(Of lanmeTro.ARTIGOS)

    Public Property CLART As DbSet(Of lanmeTro.CLART)

    Public Property CLIENTES As DbSet(Of lanmeTro.CLIENTES)

    Public Property CODPOST As DbSet(Of lanmeTro.CODPOST)

    Public Property EXCEPDES As DbSet(Of lanmeTro.EXCEPDES)

    Public Property FAMILIA As DbSet(Of lanmeTro.FAMILIA)

    Public Property GRUPOS As DbSet(Of lanmeTro.GRUPOS)

    Public Property MODOPGT As DbSet(Of lanmeTro.MODOPGT)

    Public Property MORADAS As DbSet(Of lanmeTro.MORADAS)

    Public Property RGIVA As DbSet(Of lanmeTro.RGIVA)

    Public Property DOCGCCAB As DbSet(Of lanmeTro.DOCGCCAB)

    Public Property DOCGCLIN As DbSet(Of lanmeTro.DOCGCLIN)

    Public Overridable Function velvovo_EGR_WS_ArtigoDaWeb_Get(qUALARTIGO As String) As ObjectResult(Of velvovo_EGR_WS_ArtigoDaWeb_Get_Result)
        ' A Nothing code still yields a parameter, typed String with no value, so the function
        ' always receives QUALARTIGO, as a database null.
        Dim qUALARTIGOParameter As ObjectParameter = If(qUALARTIGO IsNot Nothing, New ObjectParameter("QUALARTIGO", qUALARTIGO), New ObjectParameter("QUALARTIGO", GetType(String)))

        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_EGR_WS_ArtigoDaWeb_Get_Result)("velvovo_EGR_WS_ArtigoDaWeb_Get", qUALARTIGOParameter)
    End Function

    Public Overridable Function velvovo_EGR_WS_ClienteDaWebPorCodigo_Get(cODIGO As String) As ObjectResult(Of velvovo_EGR_WS_ClienteDaWebPorCodigo_Get_Result)
        Dim cODIGOParameter As ObjectParameter = If(cODIGO IsNot Nothing, New ObjectParameter("CODIGO", cODIGO), New ObjectParameter("CODIGO", GetType(String)))

        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_EGR_WS_ClienteDaWebPorCodigo_Get_Result)("velvovo_EGR_WS_ClienteDaWebPorCodigo_Get", cODIGOParameter)
    End Function

    Public Overridable Function velvovo_EGR_WS_FamiliasPaginados_Get(pageIndex As Nullable(Of Integer), pageSize As Nullable(Of Integer), orderBy As String) As ObjectResult(Of velvovo_EGR_WS_FamiliasPaginados_Get_Result)
        ' An empty Nullable gives an Integer-typed parameter with no value, so PageIndex and
        ' PageSize are sent as database nulls rather than omitted.
        Dim pageIndexParameter As ObjectParameter = If(pageIndex.HasValue, New ObjectParameter("PageIndex", pageIndex), New ObjectParameter("PageIndex", GetType(Integer)))

        Dim pageSizeParameter As ObjectParameter = If(pageSize.HasValue, New ObjectParameter("PageSize", pageSize), New ObjectParameter("PageSize", GetType(Integer)))

        Dim orderByParameter As ObjectParameter = If(orderBy IsNot Nothing, New ObjectParameter("OrderBy", orderBy), New ObjectParameter("OrderBy", GetType(String)))

        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_EGR_WS_FamiliasPaginados_Get_Result)("velvovo_EGR_WS_FamiliasPaginados_Get", pageIndexParameter, pageSizeParameter, orderByParameter)
    End Function

    ''' <summary>
    ''' The caller builds and owns the total parameter, and any value the function writes to it is
    ''' read from total.Value after the call; the returned Integer is the count ExecuteFunction
    ''' reports.
    ''' </summary>
    Public Overridable Function velvovo_EGR_WS_FamiliasPaginadosTotal_Get(total As ObjectParameter) As Integer
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction("velvovo_EGR_WS_FamiliasPaginadosTotal_Get", total)
    End Function

End Class
