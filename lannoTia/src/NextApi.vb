' Exposes families and commercial documents through INextApi by translating between the EGR
' contract objects and objects supplied by three welroVia connection objects, which all share one
' settings instance and one logger. Document operations follow a fixed order: ApiInicializar for
' the company, DocComAlocar for a late-bound document object, the Copy helpers in one direction or
' the other, then Ler or Validar/Inserir/Finalizar, with DocComLibertar and ApiFinalizar in a
' Finally block. Each step runs only while the result is still success. Failures are returned in
' resType/resMessage rather than thrown, so callers must check the result. Dispose releases the
' three connection objects.
Imports System.ServiceModel

Public Class NextApi
    Implements INextApi
    Implements IDisposable


    ''' <summary>
    ''' Document connection used by every document operation and by the process query; each
    ''' operation opens and closes its own API session on it.
    ''' </summary>
    Private mConnDoc As welroVia.Documentos = Nothing
    ''' <summary>
    ''' Article connection; only FamiliasGet uses it.
    ''' </summary>
    Private mConnArt As welroVia.Artigos = Nothing
    ''' <summary>
    ''' Client connection; used only to resolve an address code while copying a header into the API
    ''' document.
    ''' </summary>
    Private mConnCli As welroVia.Clientes = Nothing
    Private mSettings As welroVia.Settings = Nothing
    ''' <summary>
    ''' Set by Dispose(Boolean) so a second call does nothing.
    ''' </summary>
    Private disposed As Boolean = False
    ''' <summary>
    ''' Shared logger handed to all three connections; Dispose does not touch it.
    ''' </summary>
    Private mLog As welroVia.WinLogger = Nothing

    ''' <summary>
    ''' Settings are created first because both the log path and the three connection constructors
    ''' read them.
    ''' </summary>
    Public Sub New()

        'Carrega Settings
        mSettings = New welroVia.Settings

        'Inicializa instancia do EventLog
        mLog = New welroVia.WinLogger("selteTiaTrace")
        ' The log path comes from settings, so it is set before any connection object can write
        ' through this logger.
        mLog.PercursoLog = mSettings.NxtPercursoLog

        ' All three connections get the same logger and settings instances, so a change to either
        ' is seen by all of them.
        mConnArt = New welroVia.Artigos(mLog, mSettings)
        mConnCli = New welroVia.Clientes(mLog, mSettings)
        mConnDoc = New welroVia.Documentos(mLog, mSettings)

    End Sub

    ''' <summary>
    ''' Standard dispose pattern. Connections are released only when called from Dispose(), and each
    ''' field is set to Nothing so later use fails rather than reaching a released object. The flag
    ''' is set on every path, so repeated calls are no-ops.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Me.disposed = False Then
            If disposing Then
                If Not IsNothing(mConnCli) Then
                    mConnCli.Dispose()
                End If
                mConnCli = Nothing
                If Not IsNothing(mConnDoc) Then
                    mConnDoc.Dispose()
                End If
                mConnDoc = Nothing
                If Not IsNothing(mConnArt) Then
                    mConnArt.Dispose()
                End If
                mConnArt = Nothing
                mSettings = Nothing
            End If
        End If
        ' Set outside the inner If, so a call with disposing False still marks the instance as
        ' disposed.
        Me.disposed = True
    End Sub

    ''' <summary>
    ''' Public entry point: releases managed members and tells the runtime not to finalize this
    ''' instance.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#Region "Familias"

    ''' <summary>
    ''' Returns every family of the company as code, name and group. Activation failure returns
    ''' error with the activation message and an empty list. No families gives success with an empty
    ''' list.
    ''' </summary>
    Public Function FamiliasGet(Empresa As String) As EGRFamilias Implements INextApi.FamiliasGet
        Dim Familias As New EGRFamilias
        Dim oList As New List(Of EGRFamilia)
        Dim oFamilia As EGRFamilia = Nothing

        ' The last LogInfo argument is True only when TipoLog is Debug; error entries elsewhere
        ' pass True unconditionally, so start and end markers appear only in debug mode.
        mLog.LogInfo("FamiliasGet Inicio", EventLogEntryType.Warning, 21400, mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug)
        Familias.resType = EGRResult.EnumResultType.success
        Familias.resMessage = ""
        ' The list is attached before filling, so families added in the loop are already part of
        ' the reply, even if an exception stops the loop partway.
        Familias.Familias = oList
        Try
            ' The company must be activated on this connection before FamiliasGet is called on it.
            Dim oRes As welroVia.Result = mConnArt.ActivaEmpresa(Empresa)
            If oRes.resType <> welroVia.Result.EnumResultType.success Then
                Familias.resType = EGRResult.EnumResultType.error
                Familias.resMessage = oRes.resMessage
            Else
                ' Each row is copied into a new EGRFamilia; only Codigo, Nome and Grupo are
                ' carried over.
                For Each Familia As lanmeTro.velvovo_EGR_WS_FamiliasPaginados_Get_Result In mConnArt.FamiliasGet()
                    oFamilia = New EGRFamilia
                    With oFamilia
                        .Codigo = Familia.Codigo
                        .Nome = Familia.Nome
                        .Grupo = Familia.Grupo
                    End With
                    oList.Add(oFamilia)
                Next
            End If
        Catch Exp As Exception
            Familias.resType = EGRResult.EnumResultType.error
            ' The message is prefixed with the method name, and the inner exception message is
            ' added on a new line when one exists.
            Familias.resMessage = "FamiliasGet Erro : " & Exp.Message
            If Not IsNothing(Exp.InnerException) Then
                Familias.resMessage &= vbNewLine & "Inner : " & Exp.InnerException.Message
            End If
            mLog.LogInfo("FamiliasGet Erro: " & Exp.Message, EventLogEntryType.Error, 21400, True)
        End Try
        mLog.LogInfo("FamiliasGet Fim", EventLogEntryType.Warning, 21400, mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug)
        Return Familias

    End Function

#End Region


#Region "Documento"

    ''' <summary>
    ''' Reads one document, identified by type, number, series and year, through the document API
    ''' and returns the header and lines in contract form. The status is reported on the returned
    ''' document itself, not as a separate result.
    ''' </summary>
    Public Function DocumentoGet(Empresa As String, Tipo As String, Numero As Long, Serie As Short, Ano As Short) As EGRDocumentoComercial Implements INextApi.DocumentoGet

        Dim oResult As New EGRResult(EGRResult.EnumResultType.success, "")
        Dim oDocumento As New EGRDocumentoComercial
        Dim oCabecalho As New EGRDocumentoComercialCab
        Dim oLinhas As New List(Of EGRDocumentoComercialLin)
        ' Declared As Object, so every member used on it (Ler, UltimaMensagem, cab, Linhas) is
        ' bound late, at run time.
        Dim oApiDoc As Object = Nothing
        mLog.LogInfo("DocumentoGet Inicio Empresa " & Empresa & "Tipo " & Tipo & " Numero " & Numero.ToString & " Serie " & Serie.ToString & " Ano " & Ano.ToString, EventLogEntryType.Warning, 22100, mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug)


        oDocumento.resType = EGRResult.EnumResultType.success
        oDocumento.resMessage = ""
        ' Cab and Lns are attached before any copy, because the copy helpers write into Doc.Cab
        ' and append to Doc.Lns.
        oDocumento.Cab = oCabecalho
        oDocumento.Lns = oLinhas
        Try
            ' API calls return 0 on success; any other value means failure, and the text is then
            ' read from UltimaMensagem.
            Dim error_ As Integer = 0

            Dim oRes As welroVia.Result = Nothing
            oRes = mConnDoc.ApiInicializar(Empresa)
            If oRes.resType <> welroVia.Result.EnumResultType.success Then
                oResult.resType = EGRResult.EnumResultType.error
                oResult.resMessage = oRes.resMessage
                mLog.LogInfo("DocumentoGet Erro : " & oResult.resMessage, EventLogEntryType.Error, 22100, True)
            End If


            ' Each later step is guarded by the current status, so the first failure skips the
            ' rest but still reaches the Finally block.
            If oResult.resType = EGRResult.EnumResultType.success Then


                ' Allocation can return Nothing, which is turned into an error before any member
                ' is called on it.
                oApiDoc = mConnDoc.DocComAlocar

                If IsNothing(oApiDoc) Then
                    oResult.resType = EGRResult.EnumResultType.error
                    oResult.resMessage = "Não foi possivel Alocar Documento Comercial."
                    mLog.LogInfo("DocumentoGet Erro : " & oResult.resMessage, EventLogEntryType.Error, 22100, True)
                End If
            End If

            If oResult.resType = EGRResult.EnumResultType.success Then
                ' Loads the stored document into the allocated object; both copy steps below read
                ' from it.
                error_ = oApiDoc.Ler(Tipo, Numero, Serie, Ano)
                If error_ <> 0 Then
                    oResult.resType = EGRResult.EnumResultType.error
                    oResult.resMessage = oApiDoc.UltimaMensagem
                    mLog.LogInfo("DocumentoGet Erro : " & oResult.resMessage, EventLogEntryType.Error, 22100, True)
                End If
            End If

            If oResult.resType = EGRResult.EnumResultType.success Then
                ' The helper's result replaces oResult, so a header copy failure stops the line
                ' copy.
                oResult = CopyFromCabApiToCabContrato(oApiDoc, oDocumento)
            End If

            If oResult.resType = EGRResult.EnumResultType.success Then
                oResult = CopyFromLinhasApiToLinhasContrato(oApiDoc, oDocumento)
            End If

        Catch exp As Exception

            oResult.resType = EGRResult.EnumResultType.error
            oResult.resMessage = "DocumentoGet Erro : " & exp.Message
            If Not IsNothing(exp.InnerException) Then
                oResult.resMessage &= vbNewLine & "Inner : " & exp.InnerException.Message
            End If
            mLog.LogInfo(oResult.resMessage, EventLogEntryType.Error, 22200, True)

        Finally
            ' Runs on every path, including when allocation never happened and oApiDoc is still
            ' Nothing, so the session opened by ApiInicializar is always closed.
            mConnDoc.DocComLibertar(oApiDoc)
            mConnDoc.ApiFinalizar()

            ' Placed in Finally so the document carries the final status, including the one set by
            ' the Catch block.
            oDocumento.resType = oResult.resType
            oDocumento.resMessage = oResult.resMessage
        End Try


        mLog.LogInfo("DocumentoGet Fim", EventLogEntryType.Warning, 22100, mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug)
        Return oDocumento

    End Function

    ''' <summary>
    ''' Inserts a new document built from Doc. On success, Doc (ByRef) is refilled from the
    ''' finalized API document, so the caller gets the number, totals and computed lines. The
    ''' sequence is: header copy, line copy, Validar, Inserir, then Finalizar on a freshly allocated
    ''' object.
    ''' </summary>
    Public Function DocumentoIns(Empresa As String, ByRef Doc As EGRDocumentoComercial) As EGRResult Implements INextApi.DocumentoIns
        Dim oResult As New EGRResult(EGRResult.EnumResultType.success, "")
        Dim oApiDoc As Object = Nothing
        Dim oRes As welroVia.Result = Nothing
        Dim error_ As Integer = 0


        mLog.LogInfo("DocumentoIns InicioEmpresa " & Empresa, EventLogEntryType.Warning, 22200, mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug)
        Try

            ' A Nothing document fails before any API session is opened.
            If IsNothing(Doc) Then
                oResult.resType = EGRResult.EnumResultType.error
                oResult.resMessage = "Documento não está alocado "
                mLog.LogInfo("DocumentoIns Erro : " & oResult.resMessage, EventLogEntryType.Error, 22200, True)
            End If

            If oResult.resType = EGRResult.EnumResultType.success Then
                oRes = mConnDoc.ApiInicializar(Empresa)
                If oRes.resType <> welroVia.Result.EnumResultType.success Then
                    oResult.resType = EGRResult.EnumResultType.error
                    oResult.resMessage = oRes.resMessage
                    mLog.LogInfo("DocumentoIns Erro : " & oResult.resMessage, EventLogEntryType.Error, 22200, True)
                End If

            End If


            If oResult.resType = EGRResult.EnumResultType.success Then
                oApiDoc = mConnDoc.DocComAlocar
                If IsNothing(oApiDoc) Then
                    oResult.resType = EGRResult.EnumResultType.error
                    oResult.resMessage = "Não foi possivel alocar Documento comercial"
                    mLog.LogInfo("DocumentoIns Erro : " & oResult.resMessage, EventLogEntryType.Error, 22200, True)
                End If

            End If


            ' If the header or line copy fails, the block that validates and inserts is skipped,
            ' so nothing is written.
            If oResult.resType = EGRResult.EnumResultType.success Then
                oResult = CopyFromCabContratoToCabApi(Doc, oApiDoc)
            End If

            If oResult.resType = EGRResult.EnumResultType.success Then
                oResult = CopyFromLinhasContratoToLinhasApi(Doc, oApiDoc)
            End If

            If oResult.resType = EGRResult.EnumResultType.success Then

                mLog.LogInfo("DocumentoIns Finalizar Documento Inicio ", EventLogEntryType.Information, 22200, mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug)
                ' The origin must be set before Validar and Inserir.
                oApiDoc.Origem = welroVia.NextGcoApi.NextOrigemDocumento.genMotOriTSW
                ' Validar must return 0 before Inserir is attempted; a non-zero code flows on to
                ' the error branch below.
                error_ = oApiDoc.Validar
                If error_ = 0 Then
                    error_ = oApiDoc.Inserir
                    If error_ = 0 Then
#Region "Finaliza Documento"
                        ' The key of the inserted document is captured here, because the object
                        ' holding it is released on the next lines.
                        Dim TipoDoc As String = oApiDoc.cab.TipoDocumento
                        Dim NumDocInt As Integer = oApiDoc.cab.NossoNoDocumento
                        Dim Serie As String = oApiDoc.cab.Serie
                        Dim ano As Integer = oApiDoc.cab.ano

                        ' The inserted object is released and a new one allocated. Finalizar is
                        ' then called on the new object with the captured year, type, series and
                        ' internal number, and that object is the one copied back below.
                        mConnDoc.DocComLibertar(oApiDoc)
                        oApiDoc = mConnDoc.DocComAlocar
                        error_ = oApiDoc.Finalizar(ano, TipoDoc, Serie, NumDocInt)
#End Region

                        ' This message is replaced in the Else branch below, which sets resMessage
                        ' to UltimaMensagem alone.
                        If error_ <> 0 Then
                            oResult.resType = EGRResult.EnumResultType.error
                            oResult.resMessage = "DocumentoInsEx Erro : " & oApiDoc.UltimaMensagem
                        End If
                    End If
                End If

                ' error_ holds the last code from Validar, Inserir or Finalizar, so a failure in
                ' any of them leads to the Else branch.
                If error_ = 0 Then
                    ' The header is copied from the finalized object, so Doc.Cab gets the assigned
                    ' number and the computed totals.
                    oResult = CopyFromCabApiToCabContrato(oApiDoc, Doc)
                    ' The caller's lines are cleared because CopyFromLinhasApiToLinhasContrato
                    ' appends; without this, the input lines would stay next to the stored ones.
                    Doc.Lns.Clear()
                    If oResult.resType = EGRResult.EnumResultType.success Then oResult = CopyFromLinhasApiToLinhasContrato(oApiDoc, Doc) 'Atualiza Linhas com valores calculados
                Else
                    oResult.resType = EGRResult.EnumResultType.error
                    oResult.resMessage = oApiDoc.UltimaMensagem
                    ' Logged as Information even though it is a failure, together with the API's
                    ' accumulated log messages.
                    mLog.LogInfo("DocumentoIns Erro : " & oResult.resMessage & vbNewLine & "Inner : " & oApiDoc.AllLogFileMessages, EventLogEntryType.Information, 22200, True)
                End If

                mLog.LogInfo("DocumentoIns Finalizar Documento Fim ", EventLogEntryType.Information, 22200, mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug)
            End If


        Catch exp As Exception
            oResult.resType = EGRResult.EnumResultType.error
            oResult.resMessage = "DocumentoIns Erro : " & exp.Message
            If Not IsNothing(exp.InnerException) Then
                oResult.resMessage &= vbNewLine & "Inner : " & exp.InnerException.Message
            End If
            mLog.LogInfo(oResult.resMessage, EventLogEntryType.Error, 22200, True)
        Finally
            ' Releases whichever object oApiDoc holds at this point, which after a successful
            ' insert is the second allocation.
            mConnDoc.DocComLibertar(oApiDoc)
            mConnDoc.ApiFinalizar()
        End Try

        mLog.LogInfo("DocumentoIns Fim", EventLogEntryType.Warning, 22200, mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug)
        Return oResult

    End Function

    ''' <summary>
    ''' Updates the header of an existing document. The document is read using the key in Doc.Cab,
    ''' the header fields are overwritten from Doc, and the change is stored through
    ''' DocumentoFinalizar. Lines are neither sent nor read back, so Doc.Lns is returned as it came
    ''' in.
    ''' </summary>
    Public Function DocumentoUpd(Empresa As String, ByRef Doc As EGRDocumentoComercial) As EGRResult Implements INextApi.DocumentoUpd

        Dim oResult As New EGRResult(EGRResult.EnumResultType.success, "")
        Dim oApiDoc As Object = Nothing
        Dim oRes As welroVia.Result = Nothing
        Dim error_ As Integer = 0
        ' Receives the failure text from DocumentoFinalizar; it is only read when that call
        ' returns False.
        Dim sMsg As String = ""

        mLog.LogInfo("DocumentoUpd Inicio", EventLogEntryType.Warning, 22300, mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug)
        Try

            If IsNothing(Doc) Then
                oResult.resType = EGRResult.EnumResultType.error
                oResult.resMessage = "Documento não está alocado "
                mLog.LogInfo("DocumentoUpd Erro : " & oResult.resMessage, EventLogEntryType.Error, 22300, True)
            End If

            If oResult.resType = EGRResult.EnumResultType.success Then
                oRes = mConnDoc.ApiInicializar(Empresa)
                If oRes.resType <> welroVia.Result.EnumResultType.success Then
                    oResult.resType = EGRResult.EnumResultType.error
                    oResult.resMessage = oRes.resMessage
                    mLog.LogInfo("DocumentoUpd Erro : " & oResult.resMessage, EventLogEntryType.Error, 22300, True)
                End If
            End If

            If oResult.resType = EGRResult.EnumResultType.success Then
                oApiDoc = mConnDoc.DocComAlocar
                If IsNothing(oApiDoc) Then
                    oResult.resType = EGRResult.EnumResultType.error
                    oResult.resMessage = "Não foi possivel alocar Documento comercial"
                    mLog.LogInfo("DocumentoUpd Erro : " & oResult.resMessage, EventLogEntryType.Error, 22300, True)
                End If
            End If

            If oResult.resType = EGRResult.EnumResultType.success Then
                ' Doc.Cab must be set; a Nothing header raises here, and the Catch turns it into
                ' an error result.
                error_ = oApiDoc.Ler(Doc.Cab.Tipo, Doc.Cab.Numero, Doc.Cab.Serie, Doc.Cab.Ano)
                If error_ <> 0 Then
                    oResult.resType = EGRResult.EnumResultType.error
                    oResult.resMessage = oApiDoc.UltimaMensagem
                    mLog.LogInfo("DocumentoUpd Erro : " & oResult.resMessage, EventLogEntryType.Error, 22300, True)
                End If
            End If

            If oResult.resType = EGRResult.EnumResultType.success Then
                ' The same header copy as for insert, so the stored date becomes the current date
                ' and the caller's date is written into Observacoes after "Data original:".
                oResult = CopyFromCabContratoToCabApi(Doc, oApiDoc)
            End If

            If oResult.resType = EGRResult.EnumResultType.success Then
                ' Not created (bCriar False): the API stores the changed header with Alterar.
                If mConnDoc.DocumentoFinalizar(oApiDoc, welroVia.NextGcoApi.NextOrigemDocumento.genMotOriTSW, False, False, sMsg) Then
                    ' On success, the header is refreshed from the API object so derived fields
                    ' such as totals reach the caller.
                    oResult = CopyFromCabApiToCabContrato(oApiDoc, Doc)
                Else
                    oResult.resType = EGRResult.EnumResultType.error
                    oResult.resMessage = sMsg
                    mLog.LogInfo("DocumentoUpd Erro : " & oResult.resMessage, EventLogEntryType.Error, 22300, True)
                End If
            End If

        Catch exp As Exception
            oResult.resType = EGRResult.EnumResultType.error
            oResult.resMessage = "DocumentoUpd Erro : " & exp.Message
            If Not IsNothing(exp.InnerException) Then
                oResult.resMessage &= vbNewLine & "Inner : " & exp.InnerException.Message
            End If
            mLog.LogInfo(oResult.resMessage, EventLogEntryType.Error, 22300, True)
        Finally
            mConnDoc.DocComLibertar(oApiDoc)
            mConnDoc.ApiFinalizar()
        End Try

        mLog.LogInfo("DocumentoUpd Fim", EventLogEntryType.Warning, 22300, mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug)

        Return oResult

    End Function


    ''' <summary>
    ''' Builds an empty document locally, with success status, an empty header and an empty line
    ''' list; no API call is made. This gives callers a Lns list that DocumentoAdicionarLinha can
    ''' append to.
    ''' </summary>
    Public Function DocumentoAlocar() As EGRDocumentoComercial Implements INextApi.DocumentoAlocar

        Dim oDocumento As New EGRDocumentoComercial
        Dim oCabecalho As New EGRDocumentoComercialCab
        Dim oLinhas As New List(Of EGRDocumentoComercialLin)

        mLog.LogInfo("DocumentoAlocar Inicio ", EventLogEntryType.Warning, 22400, mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug)
        oDocumento.resType = EGRResult.EnumResultType.success
        oDocumento.resMessage = ""
        oDocumento.Cab = oCabecalho
        oDocumento.Lns = oLinhas

        mLog.LogInfo("DocumentoAlocar Fim ", EventLogEntryType.Warning, 22400, mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug)

        Return oDocumento


    End Function

    ''' <summary>
    ''' Returns a new, empty line for the caller to fill; nothing is allocated in the API.
    ''' </summary>
    Public Function DocumentoAlocarLinha() As EGRDocumentoComercialLin Implements INextApi.DocumentoAlocarLinha
        mLog.LogInfo("DocumentoAlocarLinha Inicio ", EventLogEntryType.Warning, 22500, mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug)
        Dim oLine As New EGRDocumentoComercialLin
        mLog.LogInfo("DocumentoAlocarLinha Fim ", EventLogEntryType.Warning, 22500, mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug)
        Return oLine

    End Function

    ''' <summary>
    ''' Appends ln to Doc.Lns after checking that neither is Nothing. Line contents are not checked,
    ''' and adding the same line twice leaves it twice in the list.
    ''' </summary>
    Public Function DocumentoAdicionarLinha(ByRef Doc As EGRDocumentoComercial, ln As EGRDocumentoComercialLin) As EGRResult Implements INextApi.DocumentoAdicionarLinha
        Dim oResult As New EGRResult(EGRResult.EnumResultType.success, "")

        mLog.LogInfo("DocumentoAdicionarLinha Inicio ", EventLogEntryType.Warning, 22600, mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug)

        Try
            If IsNothing(Doc) Then
                oResult.resType = EGRResult.EnumResultType.error
                oResult.resMessage = "Documento não está alocado. "
                mLog.LogInfo("DocumentoAdicionarLinha Erro " & oResult.resMessage, EventLogEntryType.Error, 22600, True)
            End If

            If oResult.resType = EGRResult.EnumResultType.success Then
                If IsNothing(ln) Then
                    oResult.resType = EGRResult.EnumResultType.error
                    oResult.resMessage = "Linha não está alocadoa."
                    mLog.LogInfo("DocumentoAdicionarLinha Erro " & oResult.resMessage, EventLogEntryType.Error, 22600, True)
                End If
            End If

            If oResult.resType = EGRResult.EnumResultType.success Then
                ' A document whose Lns is Nothing throws here; the Catch reports only the
                ' exception text, without the method prefix used elsewhere.
                Doc.Lns.Add(ln)
            End If


        Catch exp As Exception
            oResult.resType = EGRResult.EnumResultType.error
            oResult.resMessage = exp.Message
            mLog.LogInfo("DocumentoAdicionarLinha Erro " & oResult.resMessage, EventLogEntryType.Error, 22600, True)
        End Try

        mLog.LogInfo("DocumentoAdicionarLinha Fim ", EventLogEntryType.Warning, 22600, mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug)
        Return oResult

    End Function


#End Region


#Region "DocCom"

    ''' <summary>
    ''' Lists the keys (year, number, series, type) of every document recorded for a process in the
    ''' company. It activates the company with ActivaEmpresa rather than opening an API session, so
    ''' there is no allocation and nothing to release.
    ''' </summary>
    Public Function DocumentosDoProcessoGet(Empresa As String, Processo As String) As EGRDocNextKeys Implements INextApi.DocumentosDoProcessoGet
        Dim oResult As New EGRDocNextKeys
        Dim oKeys As New List(Of EGRDocNextKey)
        mLog.LogInfo("DocumentosDoProcessoGet Inicio " & vbNewLine & "Empresa : " & Empresa & vbNewLine & "Processo : " & Processo, EventLogEntryType.Warning, 22700, mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug)

        oResult.resType = EGRResult.EnumResultType.success
        oResult.resMessage = ""
        ' Docs is attached before the loop, so keys added before an exception stay in the reply
        ' while resType reports the error.
        oResult.Docs = oKeys

        Try
            Dim oRes As welroVia.Result
            Dim oDoc As EGRDocNextKey
            Dim oListaDocumentos As List(Of lanmeTro.DOCGCCAB)

            oDoc = Nothing
            oRes = mConnDoc.ActivaEmpresa(Empresa)
            ' When activation does not succeed, the reply carries its error and an empty Docs list.
            If oRes.resType = welroVia.Result.EnumResultType.success Then
                ' A Nothing list is treated as no documents: the reply stays success with an empty
                ' Docs list.
                oListaDocumentos = mConnDoc.DocumentosDoProcessoGet(Processo)
                If Not IsNothing(oListaDocumentos) Then
                    For Each dcom As lanmeTro.DOCGCCAB In oListaDocumentos
                        oDoc = New EGRDocNextKey
                        With oDoc
                            .Ano = dcom.ANO
                            .Numero = dcom.NNUMDOC
                            ' The series is trimmed, the same way CopyFromCabApiToCabContrato
                            ' trims it, so keys from both paths compare equal. A Nothing SERIE
                            ' throws here and ends in the Catch.
                            .Serie = dcom.SERIE.Trim
                            .Tipo = dcom.TPDOC
                        End With
                        oResult.Docs.Add(oDoc)
                    Next
                End If
            Else
                oResult.resType = EGRResult.EnumResultType.error
                oResult.resMessage = oRes.resMessage
            End If


        Catch exp As Exception
            oResult.resType = EGRResult.EnumResultType.error
            oResult.resMessage = "DocumentosDoProcessoGet Erro : " & exp.Message
            If Not IsNothing(exp.InnerException) Then
                oResult.resMessage &= vbNewLine & "Inner : " & exp.InnerException.Message
            End If
            mLog.LogInfo(oResult.resMessage, EventLogEntryType.Error, 22700, True)
        End Try

        mLog.LogInfo("DocumentosDoProcessoGet Fim ", EventLogEntryType.Warning, 22700, mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug)

        Return oResult

    End Function

#End Region

    ''' <summary>
    ''' Same insert sequence as DocumentoIns, but the lines come from the delimited string linhas
    ''' instead of Doc.Lns. On success, only the header is copied back and Doc.Lns is left empty.
    ''' </summary>
    Public Function DocumentoInsEx(Empresa As String, ByRef Doc As EGRDocumentoComercial, linhas As String) As EGRResult Implements INextApi.DocumentoInsEx
        Dim oResult As New EGRResult(EGRResult.EnumResultType.success, "")
        Dim oApiDoc As Object = Nothing
        Dim oRes As welroVia.Result = Nothing
        Dim error_ As Integer = 0


        mLog.LogInfo("DocumentoInsEx InicioEmpresa " & Empresa, EventLogEntryType.Warning, 22800, mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug)
        Try

            If IsNothing(Doc) Then
                oResult.resType = EGRResult.EnumResultType.error
                oResult.resMessage = "Documento não está alocado "
                mLog.LogInfo("DocumentoInsEx Erro : " & oResult.resMessage, EventLogEntryType.Error, 22800, True)
            End If

            If oResult.resType = EGRResult.EnumResultType.success Then
                oRes = mConnDoc.ApiInicializar(Empresa)
                If oRes.resType <> welroVia.Result.EnumResultType.success Then
                    oResult.resType = EGRResult.EnumResultType.error
                    oResult.resMessage = oRes.resMessage
                    mLog.LogInfo("DocumentoInsEx Erro : " & oResult.resMessage, EventLogEntryType.Error, 22800, True)
                End If

            End If


            If oResult.resType = EGRResult.EnumResultType.success Then
                oApiDoc = mConnDoc.DocComAlocar
                If IsNothing(oApiDoc) Then
                    oResult.resType = EGRResult.EnumResultType.error
                    oResult.resMessage = "Não foi possivel alocar Documento comercial"
                    mLog.LogInfo("DocumentoInsEx Erro : " & oResult.resMessage, EventLogEntryType.Error, 22800, True)
                End If

            End If


            If oResult.resType = EGRResult.EnumResultType.success Then
                ' Only the header is taken from Doc; Doc.Lns is ignored on this path.
                oResult = CopyFromCabContratoToCabApi(Doc, oApiDoc)
            End If

            If oResult.resType = EGRResult.EnumResultType.success Then
                ' Every record in linhas becomes one API line; a malformed record ends in an error
                ' result, so nothing is inserted.
                oResult = CopyFromLinhasContratoEmStringToLinhasApi(Doc, oApiDoc, linhas)
            End If

            If oResult.resType = EGRResult.EnumResultType.success Then
                ' The trace entries marked XXXX pass True, so they are written whatever TipoLog is
                ' set to.
                mLog.LogInfo("XXXX  0 -" & oApiDoc.cab.Sector & "-" & oApiDoc.cab.Serie & "-" & oApiDoc.cab.Terceiro & "-" & oApiDoc.cab.TipoDocumento, EventLogEntryType.Information, 22800, True)

                mLog.LogInfo("DocumentoInsEx Finalizar Documento Inicio ", EventLogEntryType.Information, 22800, mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug)
                oApiDoc.Origem = welroVia.NextGcoApi.NextOrigemDocumento.genMotOriTSW
                error_ = oApiDoc.Validar
                mLog.LogInfo("XXXX  1 " & error_.ToString, EventLogEntryType.Information, 22800, True)
                If error_ = 0 Then
                    error_ = oApiDoc.Inserir
                    mLog.LogInfo("XXXX  2 " & error_.ToString, EventLogEntryType.Information, 22800, True)
                    If error_ = 0 Then
#Region "Finaliza Documento"
                        ' The key is captured before release because Finalizar runs on a newly
                        ' allocated object, exactly as in DocumentoIns.
                        Dim TipoDoc As String = oApiDoc.cab.TipoDocumento
                        Dim NumDocInt As Integer = oApiDoc.cab.NossoNoDocumento
                        Dim Serie As String = oApiDoc.cab.Serie
                        Dim ano As Integer = oApiDoc.cab.ano

                        mConnDoc.DocComLibertar(oApiDoc)
                        oApiDoc = mConnDoc.DocComAlocar
                        error_ = oApiDoc.Finalizar(ano, TipoDoc, Serie, NumDocInt)
#End Region

                        mLog.LogInfo("XXXX  3 " & error_.ToString, EventLogEntryType.Information, 22800, True)
                        If error_ <> 0 Then
                            oResult.resType = EGRResult.EnumResultType.error
                            oResult.resMessage = "DocumentoInsEx Erro : " & oApiDoc.UltimaMensagem
                        End If

                    End If

                End If

                If error_ = 0 Then
                    mLog.LogInfo("XXXX  4 " & error_.ToString, EventLogEntryType.Information, 22800, True)
                    oResult = CopyFromCabApiToCabContrato(oApiDoc, Doc)
                    ' The lines are cleared and not refilled, so on success the caller gets the
                    ' stored header with an empty line list.
                    Doc.Lns.Clear()
                Else
                    oResult.resType = EGRResult.EnumResultType.error
                    oResult.resMessage = oApiDoc.UltimaMensagem
                    mLog.LogInfo("DocumentoInsEx Erro : " & oResult.resMessage & vbNewLine & "Inner : " & oApiDoc.AllLogFileMessages, EventLogEntryType.Information, 22800, True)
                End If

                mLog.LogInfo("DocumentoInsEx Finalizar Documento Fim ", EventLogEntryType.Information, 22800, mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug)
            End If


        Catch exp As Exception
            oResult.resType = EGRResult.EnumResultType.error
            oResult.resMessage = "DocumentoInsEx Erro : " & exp.Message
            If Not IsNothing(exp.InnerException) Then
                oResult.resMessage &= vbNewLine & "Inner : " & exp.InnerException.Message
            End If
            mLog.LogInfo(oResult.resMessage, EventLogEntryType.Error, 22800, True)
        Finally
            mConnDoc.DocComLibertar(oApiDoc)
            mConnDoc.ApiFinalizar()
        End Try

        mLog.LogInfo("DocumentoInsEx Fim", EventLogEntryType.Warning, 22800, mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug)
        Return oResult


    End Function


    ''' <summary>
    ''' Fills the API header from the contract header. Address fields are copied, and the client's
    ''' address code is looked up and used for billing, delivery and sending. The result is error
    ''' only when an exception occurs.
    ''' </summary>
    Private Function CopyFromCabContratoToCabApi(Doc As EGRDocumentoComercial, ByRef oDocApi As Object) As EGRResult
        Dim oResult As New EGRResult(EGRResult.EnumResultType.success, "")


        mLog.LogInfo("CopyFromCabContratoToCabApi Inicio", EventLogEntryType.Warning, 0, mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug)

        Try

            ' oDocApi is late-bound, so a property name the API does not know fails at run time
            ' and lands in the Catch.
            oDocApi.cab.TipoDocumento = Doc.Cab.Tipo
            oDocApi.cab.Sector = Doc.Cab.Sector
            oDocApi.cab.Serie = Doc.Cab.Serie.ToString
            oDocApi.cab.Terceiro = Doc.Cab.Terceiro
            ' The document date is always the current date in dd-MM-yyyy form; the caller's date
            ' is kept only as text in Observacoes.
            oDocApi.cab.Data = Format(Now, "dd-MM-yyyy")
            oDocApi.Cab.DescontoCabecalho = Doc.Cab.DescontoCab
            ' The API expects -1 for true and 0 for false.
            oDocApi.cab.IVAIncluido = IIf(Doc.Cab.IvaIncluido = True, -1, 0)
            oDocApi.cab.Observacoes = "Data original:" & Doc.Cab.Data & vbNewLine & Doc.Cab.Observacoes
            oDocApi.cab.Processo = Doc.Cab.Processo
            ' IIf evaluates both branches, so ApiParamRegimeIvaNacional is read even when the
            ' caller gives a regime; the national regime is used only when RegimeIva is Nothing.
            oDocApi.cab.RegimeIva = IIf(IsNothing(Doc.Cab.RegimeIva), mConnDoc.ApiParamRegimeIvaNacional, Doc.Cab.RegimeIva)

            oDocApi.Cab.CodigoPostalDescarga = Doc.Cab.DescargaCodPostal
            oDocApi.Cab.MoradaDescarga = Doc.Cab.DescargaMorada
            oDocApi.Cab.LocalDescarga = Doc.Cab.DescargaLocalidade
            oDocApi.Cab.PaisDescarga = Doc.Cab.DescargaPais

            Dim OndeCobrar As String = String.Empty
            ' The address code is looked up from client, unloading address and postal code, and
            ' the same code goes into all three address fields below.
            OndeCobrar = mConnCli.CodigoDaMorada(Doc.Cab.Terceiro, Doc.Cab.DescargaMorada, Doc.Cab.DescargaCodPostal)
            oDocApi.Cab.OndeCobrar = OndeCobrar
            oDocApi.Cab.OndeEntregarDoc = OndeCobrar
            oDocApi.Cab.OndeEnviarDoc = OndeCobrar

            ' The return code is not checked here; the insert paths call Validar again and check
            ' it before Inserir.
            oDocApi.validar()

        Catch exp As Exception
            oResult.resType = EGRResult.EnumResultType.error
            oResult.resMessage = "Erro ao processar Cabeçalho : " & exp.Message
            If Not IsNothing(exp.InnerException) Then
                oResult.resMessage &= vbNewLine & "Inner : " & exp.InnerException.Message
            End If

            mLog.LogInfo(oResult.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("CopyFromCabContratoToCabApi Fim", EventLogEntryType.Warning, 0, mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug)

        Return oResult

    End Function

    ''' <summary>
    ''' Adds one API line per contract line. A line that cannot be allocated is skipped, and the
    ''' result stays success. A line refused by AdicionaLinha sets an error but the loop continues,
    ''' so only the last refusal's message is kept.
    ''' </summary>
    Private Function CopyFromLinhasContratoToLinhasApi(Doc As EGRDocumentoComercial, ByRef oDocApi As Object) As EGRResult
        Dim oResult As New EGRResult(EGRResult.EnumResultType.success, "")
        Dim oLinhaApi As Object = Nothing
        Dim erro As Integer
        Dim slog As String = String.Empty

        mLog.LogInfo("CopyFromLinhasContratoToLinhasApi Inicio", EventLogEntryType.Warning, 0, mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug)

        Try

            For Each ln As EGRDocumentoComercialLin In Doc.Lns

                oLinhaApi = mConnDoc.DocComLinhaAlocar
                If Not IsNothing(oLinhaApi) Then

                    ' Article and warehouse are set before SugereValoresLin, and price,
                    ' description, discount and quantity are assigned after it, so the caller's
                    ' values are the ones left on the line.
                    oLinhaApi.TipoDeLinha = 1
                    oLinhaApi.Artigo = ln.Artigo
                    oLinhaApi.Armazem = ln.Armazem
                    oDocApi.SugereValoresLin(oLinhaApi, True, True, True, False, True, False, True)

                    If IsNothing(ln.ArtigoDescricao) = False Then oLinhaApi.Descricao = ln.ArtigoDescricao
                    oLinhaApi.PrecoUnitario = ln.PrecoUnitario

                    ' A compound discount is stored as text in Desconto, and TaxaDesconto gets its
                    ' single equivalent. For example, "10+5" on price 100 gives 100 to 90 to 85.5,
                    ' that is 14.5. Without a compound, the caller's TaxaDesconto is used as
                    ' given.
                    If IsNothing(ln.ComposicaoDesconto) = False Then
                        oLinhaApi.Desconto = ln.ComposicaoDesconto
                        oLinhaApi.TaxaDesconto = DescontoCompostoToDesconto(ln.ComposicaoDesconto, ln.PrecoUnitario)
                    Else
                        oLinhaApi.TaxaDesconto = ln.TaxaDesconto
                    End If
                    ' Quantidade and QuantidadeOrigem are always given the same value.
                    oLinhaApi.Quantidade = ln.Quantidade
                    oLinhaApi.QuantidadeOrigem = ln.Quantidade

                    ' A line the API refuses makes the result an error, so the document is not
                    ' inserted without it.
                    erro = oDocApi.AdicionaLinha(oLinhaApi)
                    If erro <> 0 Then
                        oResult.resType = EGRResult.EnumResultType.error
                        oResult.resMessage = "Erro ao processar Linhas : " & oDocApi.UltimaMensagem
                    End If
                    ' In debug mode, each line's input values and its AdicionaLinha return code
                    ' are logged as a separate entry.
                    If mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug Then
                        slog &= vbNewLine & "Artigo : " & ln.Artigo & vbNewLine & "Armazem : " & ln.Armazem & vbNewLine & "Descrição : " & ln.ArtigoDescricao
                        slog &= vbNewLine & "PrUnit : " & ln.PrecoUnitario.ToString & vbNewLine & "Quantidade : " & ln.Quantidade.ToString & vbNewLine & "TaxaDesconto : " & ln.TaxaDesconto.ToString & vbNewLine & "Desconto Composto : " & ln.ComposicaoDesconto & vbNewLine & "Retorno Inserir Linha : " & erro.ToString
                        mLog.LogInfo("CopyFromLinhasContratoToLinhasApi" & slog, EventLogEntryType.Information, 0, mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug)
                        slog = String.Empty

                    End If

                    ' Each API line is released once it has been added to the document.
                    mConnDoc.DocComLinhaLibertar(oLinhaApi)

                End If

            Next
        Catch exp As Exception
            ' Releases the line being built when the exception happened; that may be Nothing if
            ' allocation itself failed.
            mConnDoc.DocComLinhaLibertar(oLinhaApi)
            oResult.resType = EGRResult.EnumResultType.error
            oResult.resMessage = "Erro ao processar Linhas : " & exp.Message
            If Not IsNothing(exp.InnerException) Then
                oResult.resMessage &= vbNewLine & "Inner : " & exp.InnerException.Message
            End If

            mLog.LogInfo(oResult.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        ' The count logged is of the input lines, not of the lines the API accepted.
        mLog.LogInfo("CopyFromLinhasContratoToLinhasApi Fim " & vbNewLine & "Linhas : " & Doc.Lns.Count.ToString, EventLogEntryType.Warning, 0, mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug)

        Return oResult

    End Function

    ''' <summary>
    ''' Parses sLinhas into API lines. Records are split on Chr(254) and fields on Chr(255), by
    ''' position: 0 description, 1 warehouse, 2 article, 3 compound discount, 4 discount rate, 5
    ''' unit price, 6 quantity. A field equal to vbNullChar leaves the warehouse, description or
    ''' compound discount unset.
    ''' </summary>
    Private Function CopyFromLinhasContratoEmStringToLinhasApi(Doc As EGRDocumentoComercial, ByRef oDocApi As Object, sLinhas As String) As EGRResult
        Dim oResult As New EGRResult(EGRResult.EnumResultType.success, "")
        Dim oLinhaApi As Object = Nothing
        Dim erro As Integer, pos As Integer
        Dim slog As String = String.Empty

        mLog.LogInfo("CopyFromLinhasContratoEmStringToLinhasApi Inicio", EventLogEntryType.Warning, 0, mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug)
        Dim sRegistos() As String
        Dim lnc() As String
        Try

            ' Empty records, such as one after a trailing separator, are skipped by the length
            ' check below. A Nothing sLinhas throws here and becomes an error result.
            sRegistos = sLinhas.Split(Chr(254))
            For pos = 0 To sRegistos.Length - 1
                If sRegistos(pos).Length > 0 Then
                    ' A record with fewer than seven fields raises an index exception at the first
                    ' missing position, which ends the whole parse with an error.
                    lnc = sRegistos(pos).Split(Chr(255))
                    oLinhaApi = mConnDoc.DocComLinhaAlocar
                    If Not IsNothing(oLinhaApi) Then

                        oLinhaApi.TipoDeLinha = 1
                        oLinhaApi.Artigo = lnc(2)
                        If lnc(1) = vbNullChar Then
                        Else
                            oLinhaApi.Armazem = lnc(1)
                        End If

                        ' As in the list-based helper, suggestions are requested after article and
                        ' warehouse and before the remaining fields, so the remaining fields
                        ' override them.
                        oDocApi.SugereValoresLin(oLinhaApi, True, True, True, False, True, False, True)

                        If lnc(0) = vbNullChar Then
                        Else
                            oLinhaApi.Descricao = lnc(0)
                        End If

                        oLinhaApi.PrecoUnitario = Convert.ToDouble(lnc(5))
                        ' The rate is assigned as a string to the late-bound property and
                        ' converted at run time. It stays on the line unless a non-empty compound
                        ' discount replaces it below.
                        oLinhaApi.TaxaDesconto = lnc(4)
                        If lnc(3) = vbNullChar Then
                            oLinhaApi.TaxaDesconto = lnc(4)
                        Else
                            oLinhaApi.Desconto = lnc(3)
                            ' An empty compound field sets Desconto to "" and keeps the rate from
                            ' field 4. A non-empty one recomputes the rate; for example "10+5"
                            ' with price "100" gives 14.5.
                            If lnc(3).Length > 0 Then
                                oLinhaApi.TaxaDesconto = DescontoCompostoToDesconto(lnc(3), Convert.ToDouble(lnc(5)))
                            End If
                        End If
                        oLinhaApi.Quantidade = Convert.ToDouble(lnc(6))
                        oLinhaApi.QuantidadeOrigem = Convert.ToDouble(lnc(6))

                        erro = oDocApi.AdicionaLinha(oLinhaApi)
                        If erro <> 0 Then
                            oResult.resType = EGRResult.EnumResultType.error
                            oResult.resMessage = "Erro ao processar Linhas : " & oDocApi.UltimaMensagem
                        End If
                        If mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug Then
                            ' These values are read back from the API line, so they show what the
                            ' line holds after SugereValoresLin.
                            slog &= vbNewLine & "Artigo : " & oLinhaApi.Artigo
                            slog &= vbNewLine & "Armazem : " & oLinhaApi.Armazem
                            slog &= vbNewLine & "Descrição : " & oLinhaApi.Descricao
                            slog &= vbNewLine & "PrUnit : " & lnc(5) & vbNewLine & "Quantidade : " & lnc(6) & vbNewLine & "TaxaDesconto : " & lnc(4) & vbNewLine & "Desconto Composto : " & lnc(3) & vbNewLine & "Retorno Inserir Linha : " & erro.ToString
                            mLog.LogInfo("CopyFromLinhasContratoEmStringToLinhasApi" & slog, EventLogEntryType.Information, 0, mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug)
                            slog = String.Empty
                        End If

                        mConnDoc.DocComLinhaLibertar(oLinhaApi)
                    End If
                End If
            Next

        Catch exp As Exception
            mConnDoc.DocComLinhaLibertar(oLinhaApi)
            oResult.resType = EGRResult.EnumResultType.error
            oResult.resMessage = "Erro ao processar Linhas : " & exp.Message
            If Not IsNothing(exp.InnerException) Then
                oResult.resMessage &= vbNewLine & "Inner : " & exp.InnerException.Message
            End If

            mLog.LogInfo(oResult.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        ' The count here is read from the API document, so it shows every line it holds, unlike
        ' the other helper, which counts its input.
        mLog.LogInfo("CopyFromLinhasContratoEmStringToLinhasApi Fim " & vbNewLine & "Linhas : " & oDocApi.Linhas().Count.ToString, EventLogEntryType.Warning, 0, mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug)

        Return oResult

    End Function

    ''' <summary>
    ''' Turns a compound discount such as "10+5+2" into one equivalent percentage of dPrUnit. Each
    ''' step applies to the price already reduced by the previous steps, not to the original price.
    ''' At most three "+" segments are used and any further ones are ignored. Empty segments are
    ''' skipped, so "10++5" applies 10 and then 5. A segment that does not parse throws, and the
    ''' caller reports it as a line error.
    ''' </summary>
    Private Function DescontoCompostoToDesconto(sComposicao As String, dPrUnit As Double) As Double
        ' The result is a percentage between the original price and the price after all steps.
        Dim FinalDiscount As Double = 0
        Dim oValores() As String
        Dim dValorDesconto As Double = 0
        Dim dDesconto As Double = 0
        Dim dPrUnitD As Double = 0

        ' An empty composition means no discount. The string must not be Nothing, and both callers
        ' check for that first.
        If sComposicao.Length = 0 Then Return FinalDiscount
        ' A zero price returns 0 before the division at the end could divide by zero.
        If dPrUnit = 0 Then Return FinalDiscount

        oValores = sComposicao.Split("+")
        ' dPrUnitD is the running price, reduced step by step.
        dPrUnitD = dPrUnit
        If oValores.Length >= 1 Then
            If oValores(0).Length > 0 Then
                ' Segments are parsed as Single with the current culture. A malformed segment
                ' throws, and the exception is passed on to the caller.
                dDesconto = (Convert.ToSingle(oValores(0)) / 100)
                ' The first step applies to the original price, and later steps reduce the running
                ' price.
                dPrUnitD = dPrUnit - (dPrUnit * dDesconto)
            End If
        End If

        ' The second step applies to the price left after the first; a "10+" composition has an
        ' empty second segment and is skipped.
        If oValores.Length >= 2 Then
            If oValores(1).Length > 0 Then
                dDesconto = (Convert.ToSingle(oValores(1)) / 100)
                dPrUnitD -= dPrUnitD * dDesconto
            End If
        End If

        If oValores.Length >= 3 Then
            If oValores(2).Length > 0 Then
                dDesconto = (Convert.ToSingle(oValores(2)) / 100)
                dPrUnitD -= dPrUnitD * dDesconto
            End If
        End If


        ' Price cancels out of the ratio, so any non-zero price gives the same rate. For example,
        ' "10+5+2" on 50: 50 to 45 to 42.75 to 41.895; 41.895 × 100 / 50 = 83.79; the result is
        ' 16.21. Each step's fraction has Single precision, so the last digits can differ from
        ' exact decimal arithmetic.
        dValorDesconto = ((dPrUnitD * 100) / dPrUnit)
        FinalDiscount = 100 - dValorDesconto

        Return FinalDiscount

    End Function

    ''' <summary>
    ''' Copies the API header into Doc.Cab, including the number and totals set by the API. Doc.Cab
    ''' must already exist. Fields copied before an exception stay in Doc.Cab, and the result
    ''' reports the error.
    ''' </summary>
    Private Function CopyFromCabApiToCabContrato(ByRef oDocApi As Object, ByRef Doc As EGRDocumentoComercial) As EGRResult
        Dim oResult As New EGRResult(EGRResult.EnumResultType.success, "")

        mLog.LogInfo("CopyFromCabApiToCabContrato Inicio", EventLogEntryType.Warning, 0, mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug)

        Try
            With Doc
                .Cab.Ano = oDocApi.cab.Ano
                ' A negative NumeroViasEmitidas marks the document as cancelled; zero or more
                ' means not cancelled.
                .Cab.Anulado = IIf(oDocApi.Cab.NumeroViasEmitidas >= 0, False, True)
                .Cab.Data = oDocApi.cab.Data
                .Cab.DescargaCodPostal = oDocApi.Cab.CodigoPostalDescarga
                .Cab.DescargaData = oDocApi.Cab.DataDescarga
                .Cab.DescargaLocalidade = oDocApi.Cab.LocalDescarga
                .Cab.DescargaMorada = oDocApi.cab.MoradaDescarga
                .Cab.DescargaPais = oDocApi.Cab.PaisDescarga
                .Cab.DescontoCab = oDocApi.Cab.DescontoCabValor
                .Cab.DescontosLinha = oDocApi.Cab.DescontoLinhas
                ' Only -1 maps to True; any other value maps to False.
                .Cab.IvaIncluido = IIf(oDocApi.cab.IVAIncluido = -1, True, False)
                .Cab.Liquidado = IIf(oDocApi.cab.Liquidado = -1, True, False)
                .Cab.Matricula = oDocApi.Cab.Matricula
                ' The contract number is the API's NossoNoDocumento, the same field used as the
                ' key for Finalizar in the insert paths.
                .Cab.Numero = oDocApi.cab.NossoNoDocumento
                .Cab.Observacoes = oDocApi.cab.Observacoes
                .Cab.Processo = oDocApi.cab.Processo
                .Cab.RegimeIva = oDocApi.cab.RegimeIva
                .Cab.Sector = oDocApi.cab.Sector
                ' Trimmed, as in DocumentosDoProcessoGet, so series values match across both
                ' paths.
                .Cab.Serie = oDocApi.cab.Serie.trim
                .Cab.Terceiro = oDocApi.cab.Terceiro
                .Cab.Tipo = oDocApi.cab.TipoDocumento
                .Cab.TotalDocumento = oDocApi.Cab.TotalDocumento
                .Cab.TotalIVA = oDocApi.Cab.TotalIva
                .Cab.TotalMercadoria = oDocApi.Cab.TotalMercadoria
                .Cab.TotalOutros = oDocApi.Cab.TotalOutros
            End With
        Catch exp As Exception
            oResult.resType = EGRResult.EnumResultType.error
            oResult.resMessage = "Erro ao processar Cabeçalho : " & exp.Message
            If Not IsNothing(exp.InnerException) Then
                oResult.resMessage &= vbNewLine & "Inner : " & exp.InnerException.Message
            End If

            mLog.LogInfo(oResult.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("CopyFromCabApiToCabContrato Fim", EventLogEntryType.Warning, 0, mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug)

        Return oResult

    End Function

    ''' <summary>
    ''' Appends one contract line per API line, with amounts computed by the API. It does not clear
    ''' Doc.Lns first, so callers that want only these lines must clear the list before calling, as
    ''' DocumentoIns does.
    ''' </summary>
    Private Function CopyFromLinhasApiToLinhasContrato(ByRef oDocApi As Object, Doc As EGRDocumentoComercial) As EGRResult

        Dim oResult As New EGRResult(EGRResult.EnumResultType.success, "")

        Dim Linha As EGRDocumentoComercialLin = Nothing
        Dim iIndex As Integer = 0

        mLog.LogInfo("CopyFromLinhasApiToLinhasContrato Inicio", EventLogEntryType.Warning, 0, mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug)

        Try
            ' API lines are indexed from 1 to Count.
            For iIndex = 1 To oDocApi.Linhas().Count
                Linha = New EGRDocumentoComercialLin
                With Linha
                    .Armazem = oDocApi.Linhas(iIndex).Armazem
                    .ArtigoDescricao = oDocApi.Linhas(iIndex).Descricao
                    .Artigo = oDocApi.Linhas(iIndex).Artigo
                    .Linha = oDocApi.Linhas(iIndex).NumeroDaLinha
                    .Quantidade = oDocApi.Linhas(iIndex).Quantidade
                    .PrecoUnitario = oDocApi.Linhas(iIndex).PrecoUnitario
                    ' The discounted unit price is the price minus the line discount spread over
                    ' the quantity: price 10, quantity 4, discount 6 gives 10 - 1.5 = 8.5. IIf
                    ' evaluates both branches, so the division runs even when the discount is
                    ' zero.
                    .PrecoUnitarioComDesconto = IIf(oDocApi.Linhas(iIndex).ValorDescontoLinha() = 0, .PrecoUnitario, .PrecoUnitario - (oDocApi.Linhas(iIndex).ValorDescontoLinha() / Linha.Quantidade))
                    .TaxaIva = oDocApi.Linhas(iIndex).TaxaIva()
                    .TotalComDesconto = oDocApi.Linhas(iIndex).valor()
                    ' The total without discount is rebuilt as the discounted line value plus the
                    ' line discount: value 34 and discount 6 gives 40.
                    .TotalSemDesconto = oDocApi.Linhas(iIndex).valor() + oDocApi.Linhas(iIndex).ValorDescontoLinha()
                    .ValorDesconto = oDocApi.Linhas(iIndex).ValorDescontoLinha()
                    .TaxaDesconto = oDocApi.Linhas(iIndex).TaxaDesconto
                    ' The compound discount text goes back into ComposicaoDesconto, next to the
                    ' single equivalent rate in TaxaDesconto.
                    .ComposicaoDesconto = oDocApi.Linhas(iIndex).Desconto
                    .ValorIva = oDocApi.Linhas(iIndex).IvaLinhas()
                End With
                ' Lines added before an exception stay in Doc.Lns while the result reports the
                ' error.
                Doc.Lns.Add(Linha)
            Next

        Catch exp As Exception
            oResult.resType = EGRResult.EnumResultType.error
            oResult.resMessage = "Erro ao processar Linhas : " & exp.Message
            If Not IsNothing(exp.InnerException) Then
                oResult.resMessage &= vbNewLine & "Inner : " & exp.InnerException.Message
            End If

            mLog.LogInfo(oResult.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("CopyFromLinhasApiToLinhasContrato Fim " & vbNewLine & "Linhas : " & Doc.Lns.Count.ToString, EventLogEntryType.Warning, 0, mSettings.TipoLog = welroVia.Settings.EnumTipoLog.Debug)

        Return oResult

    End Function

End Class
