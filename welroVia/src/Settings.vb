' Loads database, service-credential and log settings once, at construction, and exposes them
' through read-only properties. It reads the application's appSettings first, and falls back to a
' config XML file in the current directory when that section is missing or empty. It then reads a
' key=value text file from the folder named by ApiPercursoNext. The constructor's order matters,
' because LerNextWin builds its path from a value that LerConfigOnConfig must already have loaded.
' A company argument equal to "GRILOESP" (any casing) selects the ESP database and company key,
' and any other value selects POR.
Imports System.Configuration
Imports System.Xml.XPath
Imports System.Xml
Imports System.IO
Public Class Settings
    ''' <summary>
    ''' File name that LerNextWin appends to the ApiPercursoNext folder.
    ''' </summary>
    Private Const cNextWinName As String = "next.win"
    ''' <summary>
    ''' Compared against LCase of each key in LerNextWin, so it must stay lowercase.
    ''' </summary>
    Private Const cNextWinComandoPercImg As String = "percimgweb"
    ''' <summary>
    ''' Suffix added after the POR company key when LerNextWin builds the image folder path.
    ''' </summary>
    Private Const cNextSufixoPercImg As String = "_ARTG\"

    ''' <summary>
    ''' Fields start empty. LerConfigExternal leaves any key missing from its file at this value,
    ''' while LerConfigOnConfig assigns whatever AppSettings.Item returns, which is Nothing for a
    ''' missing key.
    ''' </summary>
    Private mVelvovoPercursoNextWin As String = ""
    Private mVelvovoEmpresaNextPOR As String = ""
    Private mVelvovoEmpresaNextESP As String = ""
    Private mVelvovoUserApiNext As String = ""
    Private mVelvovoPasswordApiNext As String = ""
    Private mVelvovoUserApiNextAlt As String = ""
    Private mVelvovoPasswordApiNextAlt As String = ""
    Private mVelvovoPercursoLogNext As String = ""

    Private mVelvovoUserSql As String = ""
    Private mVelvovoPasswordSql As String = ""
    Private mVelvovoBaseDadosSqlPOR As String = ""
    Private mVelvovoBaseDadosSqlESP As String = ""
    Private mVelvovoServerSql As String = ""

    Private mVelvovoTipoLog As String = ""
    Private mVelvovoPercursoLog As String = ""

    ''' <summary>
    ''' Debug is an alias sharing the value 1 with EmDebug.
    ''' </summary>
    Public Enum EnumTipoLog
        EmErro = 0
        EmDebug = 1
        Debug = EmDebug
    End Enum

    ''' <summary>
    ''' Configuration must be read before LerNextWin, which depends on mVelvovoPercursoNextWin.
    ''' </summary>
    Public Sub New()
        LerConfigOnConfig()
        LerNextWin()
    End Sub
    Public ReadOnly Property PercursoLog() As String
        Get
            ' Guarantees a trailing backslash so a file name can be appended directly, e.g.
            ' "C:\Logs" becomes "C:\Logs\".
            Return IIf(Right(mVelvovoPercursoLog, 1) = "\", mVelvovoPercursoLog, mVelvovoPercursoLog + "\")
        End Get
    End Property
    Public ReadOnly Property TipoLog() As EnumTipoLog
        Get
            ' Only "sempre", in any casing, enables debug logging; empty, missing or any other
            ' text yields EmErro.
            If LCase(mVelvovoTipoLog) = "sempre" Then
                Return EnumTipoLog.EmDebug
            Else
                Return EnumTipoLog.EmErro
            End If
        End Get
    End Property
    ''' <summary>
    ''' Default property, so an instance can be indexed by company, e.g. settings("griloesp") uses
    ''' mVelvovoBaseDadosSqlESP and settings("X") uses the POR database. A Nothing argument throws
    ''' on ToUpper.
    ''' </summary>
    Default Public ReadOnly Property ConnectionString(ByVal Empresa As String) As String
        Get
            Dim cs As SqlClient.SqlConnectionStringBuilder = New SqlClient.SqlConnectionStringBuilder
            Dim DataBase As String = String.Empty

            If Empresa.ToUpper = "GRILOESP" Then
                DataBase = mVelvovoBaseDadosSqlESP
            Else
                DataBase = mVelvovoBaseDadosSqlPOR
            End If

            ' Allows several open readers on one connection at once.
            cs.MultipleActiveResultSets = True
            cs.DataSource = mVelvovoServerSql
            cs.InitialCatalog = DataBase
            cs.UserID = mVelvovoUserSql
            cs.Password = mVelvovoPasswordSql
            ' With this set, the password stays readable in the connection's ConnectionString
            ' after it opens.
            cs.PersistSecurityInfo = True

            Dim ecb As New System.Data.EntityClient.EntityConnectionStringBuilder
            ecb.ProviderConnectionString = cs.ToString
            ecb.Metadata = "res://*/NextGcModel.csdl|res://*/NextGcModel.ssdl|res://*/NextGcModel.msl"
            ecb.Provider = "System.Data.SqlClient"
            Return ecb.ToString 'CONNECTION STRING DA BASE DE DADOS
        End Get
    End Property
    Public ReadOnly Property NxtPercursoNextWin() As String
        Get
            Return mVelvovoPercursoNextWin
        End Get
    End Property
    Public ReadOnly Property NxtPercursoLog() As String
        Get
            Return mVelvovoPercursoLogNext
        End Get
    End Property
    Public ReadOnly Property NxtEmpresaPOR() As String
        Get
            Return mVelvovoEmpresaNextPOR
        End Get
    End Property
    Public ReadOnly Property NxtEmpresaESP() As String
        Get
            Return mVelvovoEmpresaNextESP
        End Get
    End Property
    ''' <summary>
    ''' Same company rule as ConnectionString: "GRILOESP" in any casing gives the ESP key, anything
    ''' else gives POR.
    ''' </summary>
    Public Function NxtEmpresa(ByVal Empresa As String) As String
        Dim ChaveEmpresa As String = String.Empty
        If Empresa.ToUpper = "GRILOESP" Then
            ChaveEmpresa = mVelvovoEmpresaNextESP
        Else
            ChaveEmpresa = mVelvovoEmpresaNextPOR
        End If
        Return ChaveEmpresa
    End Function
    Public ReadOnly Property NxtUser() As String
        Get
            Return mVelvovoUserApiNext
        End Get
    End Property
    Public ReadOnly Property NxtPassWord() As String
        Get
            Return mVelvovoPasswordApiNext
        End Get
    End Property
    Public ReadOnly Property NxtUserAlt() As String
        Get
            Return mVelvovoUserApiNextAlt
        End Get
    End Property
    Public ReadOnly Property NxtPassWordAlt() As String
        Get
            Return mVelvovoPasswordApiNextAlt
        End Get
    End Property
    ''' <summary>
    ''' An absent or empty appSettings section sends reading to LerConfigExternal, so a single key
    ''' in appSettings is enough to bypass the external file.
    ''' </summary>
    Private Sub LerConfigOnConfig()
        Dim appSettings = ConfigurationManager.AppSettings
        If Not IsNothing(appSettings) Then
            If appSettings.Count > 0 Then
                mVelvovoUserApiNext = ConfigurationManager.AppSettings.Item("ApiUser")
                mVelvovoPasswordApiNext = ConfigurationManager.AppSettings.Item("ApiPassword")
                ' A missing ApiPassword key yields "" here rather than Nothing, since Len(Nothing)
                ' is 0 and Desencripta then returns an empty string.
                mVelvovoPasswordApiNext = Desencripta(mVelvovoPasswordApiNext)

                mVelvovoUserApiNextAlt = ConfigurationManager.AppSettings.Item("ApiUserAlt")
                mVelvovoPasswordApiNextAlt = ConfigurationManager.AppSettings.Item("ApiPasswordAlt")
                mVelvovoPasswordApiNextAlt = Desencripta(mVelvovoPasswordApiNextAlt)

                mVelvovoEmpresaNextPOR = ConfigurationManager.AppSettings.Item("ApiEmpresaPOR")
                mVelvovoEmpresaNextESP = ConfigurationManager.AppSettings.Item("ApiEmpresaESP")
                mVelvovoPercursoLogNext = ConfigurationManager.AppSettings.Item("ApiPercursoLog")
                mVelvovoPercursoNextWin = ConfigurationManager.AppSettings.Item("ApiPercursoNext")

                mVelvovoUserSql = ConfigurationManager.AppSettings.Item("SqlUser")
                mVelvovoPasswordSql = ConfigurationManager.AppSettings.Item("SqlPassword")
                mVelvovoPasswordSql = Desencripta(mVelvovoPasswordSql)

                mVelvovoBaseDadosSqlPOR = ConfigurationManager.AppSettings.Item("SqlBaseDadosPOR")
                mVelvovoBaseDadosSqlESP = ConfigurationManager.AppSettings.Item("SqlBaseDadosESP")
                mVelvovoServerSql = ConfigurationManager.AppSettings.Item("SqlServer")

                mVelvovoTipoLog = ConfigurationManager.AppSettings.Item("velvovoTipoLog")
                mVelvovoPercursoLog = ConfigurationManager.AppSettings.Item("velvovoPercursoLog")
            Else
                LerConfigExternal()
            End If
        Else
            LerConfigExternal()
        End If
    End Sub
    ''' <summary>
    ''' CurDir is the process's current working directory, which can differ from the executable's
    ''' folder. If the file is missing or its XML is invalid, Load throws out of the constructor.
    ''' </summary>
    Private Sub LerConfigExternal()
        Dim xmldoc As New System.Xml.XmlDocument
        Dim nodeList As System.Xml.XmlNodeList
        Dim XmlPath As String = ""
        XmlPath = CurDir()
        xmldoc.Load(XmlPath + "\GestArm_Eg.EXE.Config")
        nodeList = xmldoc.SelectNodes("/configuration/appSettings/add")

        For Each node As XmlNode In nodeList
            Dim attributes As XmlAttributeCollection = node.Attributes
            ' Relies on attribute position: the key must be the first attribute and the value the
            ' second. A node with fewer than two attributes throws.
            ' Unknown keys are ignored. A key that appears twice keeps its last value.
            Select Case attributes(0).Value
                Case "ApiUser"
                    mVelvovoUserApiNext = attributes(1).Value
                Case "ApiPassword"
                    mVelvovoPasswordApiNext = attributes(1).Value
                Case "ApiUserAlt"
                    mVelvovoUserApiNextAlt = attributes(1).Value
                Case "ApiPasswordAlt"
                    mVelvovoPasswordApiNextAlt = attributes(1).Value
                Case "ApiEmpresaPOR"
                    mVelvovoEmpresaNextPOR = attributes(1).Value
                Case "ApiEmpresaESP"
                    mVelvovoEmpresaNextESP = attributes(1).Value
                Case "ApiPercursoLog"
                    mVelvovoPercursoLogNext = attributes(1).Value
                Case "ApiPercursoNext"
                    mVelvovoPercursoNextWin = attributes(1).Value
                Case "SqlUser"
                    mVelvovoUserSql = attributes(1).Value
                Case "SqlPassword"
                    mVelvovoPasswordSql = attributes(1).Value
                Case "SqlBaseDadosPOR"
                    mVelvovoBaseDadosSqlPOR = attributes(1).Value
                Case "SqlBaseDadosESP"
                    mVelvovoBaseDadosSqlESP = attributes(1).Value
                Case "SqlServer"
                    mVelvovoServerSql = attributes(1).Value

                Case "velvovoTipoLog"
                    mVelvovoTipoLog = attributes(1).Value
                Case "velvovoPercursoLog"
                    mVelvovoPercursoLog = attributes(1).Value
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Lowers each character code by 5 and then by 8, 13 in total, e.g. "Z" (90) becomes "M" (77).
    ''' An empty or Nothing input returns "". A character whose code falls below 0 makes Chr throw.
    ''' </summary>
    Private Function Desencripta(ByVal texto As String) As String
        Dim ch As String = ""
        Dim ch2 As String = ""
        Dim txt As String = ""
        Dim iLen As Integer = 0

        txt = texto
        iLen = Len(texto)
        For i As Integer = 1 To iLen
            ch = Mid(txt, i, 1)
            ch = Asc(ch)
            ch = ch - 10 + 5
            ch = Chr(ch)
            ch = Asc(ch)
            ch = ch - 10 + 2
            ch = Chr(ch)
            ch2 = ch2 + ch
        Next
        Desencripta = ch2
    End Function
    ''' <summary>
    ''' Reads the whole file, splits it on CRLF only, drops text from the first apostrophe on each
    ''' line, and parses key=value pairs. A missing file or any parse error is caught and ignored,
    ''' leaving settings unchanged.
    ''' </summary>
    Private Sub LerNextWin()
        Dim sPath As String = ""
        sPath = mVelvovoPercursoNextWin
        sPath = IIf(Right(sPath, 1) = "\", sPath, sPath + "\") + cNextWinName
        Try
            Dim ALine As String
            Using LineReader As New System.IO.StreamReader(sPath)
                ALine = LineReader.ReadToEnd
            End Using

            Dim PerImg As String = ""
            If Len(Trim(ALine)) > 0 Then
                Dim LinhasConfig As String()
                ' Lines ending with a lone LF are not split and stay as a single entry.
                LinhasConfig = Split(ALine, vbCrLf)

                Dim LinhaAux As String
                Dim Pos As Integer
                For Each LinhaAux In LinhasConfig
                    Pos = InStr(LinhaAux, "'")
                    ' E.g. "PercImgWeb = D:\img ' note" becomes "PercImgWeb = D:\img", giving key
                    ' "PercImgWeb" and value "D:\img".
                    If Pos > 0 Then LinhaAux = Left(LinhaAux, Pos - 1)
                    If Len(Trim(LinhaAux)) > 0 Then
                        Dim strLin As String() = Split(LinhaAux, "=")

                        Dim Valor As String
                        Dim Chave As String

                        Chave = Trim(strLin(0))
                        ' A line without "=" gives an empty value. For "a=b=c", only "b" is kept.
                        Valor = If(UBound(strLin) < 1, "", Trim(strLin(1)))

                        ' If the key appears more than once, the last occurrence wins.
                        If LCase(Chave) = cNextWinComandoPercImg Then PerImg = Valor
                    End If
                Next
            End If

            If PerImg <> "" Then
                ' E.g. "D:\img" with POR company key "E1" becomes "D:\img\E1_ARTG\".
                PerImg = IIf(Right(PerImg, 1) = "\", PerImg, PerImg + "\") + mVelvovoEmpresaNextPOR + cNextSufixoPercImg
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
