' Writes log messages to the Windows event log under a fixed source name. If the constructor
' cannot check or register that source, it switches for the life of the object to appending lines
' to a text file. Every LogInfo overload returns immediately when Escreve is False. The exception
' and plain-message overloads go through Info as Information entries, while the two four-argument
' overloads take an explicit entry type and event ID. In file mode the path is PercursoLog + log
' name + ".TXT".
Imports System.IO
Imports System.Diagnostics
Public Class WinLogger
    ''' <summary>
    ''' Default event log name, also used as the base name of the fallback text file.
    ''' </summary>
    Private Const cLogFileName As String = "selteTiaTrace"
    Private mLogFileName As String = ""
    Private mLogAppName As String = ""
    Private mOnVelvovoFile As Boolean = False

    Public Enum EnumTipoLog
        EmErro = 0
        EmDebug = 1
    End Enum


    ''' <summary>
    ''' Prefixed verbatim to the file name, so it needs a trailing backslash. For example,
    ''' "C:\Logs\" gives "C:\Logs\selteTiaTrace.TXT". Left unset, it yields a path relative to the
    ''' current directory.
    ''' </summary>
    Private mPercursoLog As String
    Public Property PercursoLog() As String
        Get
            Return mPercursoLog
        End Get
        Set(ByVal value As String)
            mPercursoLog = value
        End Set
    End Property

    Public Sub New()
        mLogFileName = cLogFileName
        mLogAppName = "RenvaRia WS SageNext API"
        Try
            ' Checking or creating a source can need elevated rights, and any failure selects file
            ' mode. If the source already exists, the log name given here does not change where it
            ' writes.
            If Not EventLog.SourceExists(mLogAppName) Then EventLog.CreateEventSource(mLogAppName, mLogFileName)
        Catch ex As Exception
            mOnVelvovoFile = True
        End Try
    End Sub

    ''' <summary>
    ''' Same as the default constructor, but LogName also becomes the text file's base name.
    ''' </summary>
    Public Sub New(ByVal LogName As String)
        mLogFileName = LogName
        mLogAppName = "RenvaRia WS SageNext API"
        Try
            If Not EventLog.SourceExists(mLogAppName) Then EventLog.CreateEventSource(mLogAppName, mLogFileName)
        Catch ex As Exception
            mOnVelvovoFile = True
        End Try
    End Sub

    Public Sub LogInfo(ByVal ex As Exception, ByVal Escreve As Boolean)
        If Not Escreve Then Exit Sub

        Try
            ' The last frame is the outermost one recorded in the exception's trace. Without debug
            ' symbols the file name is Nothing and the line is 0. An exception with no frames
            ' makes GetFrame return Nothing, and the catch then logs the message alone.
            Dim st As New System.Diagnostics.StackTrace(ex, True)
            Dim filename As String = st.GetFrame(st.FrameCount - 1).GetFileName()
            Dim linenumber As Integer = st.GetFrame(st.FrameCount - 1).GetFileLineNumber()
            Call Info("Erro em: " + filename + " Linha:" + linenumber.ToString + " Descrição: " + ex.Message)
        Catch nErr As Exception
            Call Info(ex.Message)
        End Try
    End Sub

    Public Sub LogInfo(ByVal message As String, ByVal Escreve As Boolean)
        If Not Escreve Then Exit Sub
        Try
            Call Info(message)
        Catch ex As Exception
            Call Info(ex.Message)
        End Try

    End Sub

    Public Sub LogInfo(ByVal info As Object, ByVal type As EventLogEntryType, ByVal eventID As Integer, ByVal Escreve As Boolean)
        If Not Escreve Then Exit Sub
        ' Event log failures are swallowed silently, while file I/O errors here are not caught and
        ' reach the caller.
        If Not mOnVelvovoFile Then
            Try
                Dim WinLog As New EventLog
                WinLog.Source = mLogAppName
                WinLog.WriteEntry(info.ToString(), type, eventID)
            Catch ex As Exception

            End Try
        Else
            Dim MyFile As FileStream = Nothing
            ' Each call opens, writes one timestamped line and closes the file.
            If Not File.Exists(mPercursoLog + mLogFileName + ".TXT") Then
                MyFile = File.Create(mPercursoLog + mLogFileName + ".TXT")
            Else
                MyFile = New FileStream(mPercursoLog + mLogFileName + ".TXT", FileMode.Append, FileAccess.Write)
            End If

            Dim Writer As New StreamWriter(MyFile)
            Writer.WriteLine(Date.Now + " " + info.ToString)
            Writer.Close()
            MyFile.Close()
        End If
    End Sub

    ''' <summary>
    ''' Chosen over the Object overload for String arguments and behaves identically.
    ''' </summary>
    Public Sub LogInfo(ByVal info As String, ByVal type As EventLogEntryType, ByVal eventID As Integer, ByVal Escreve As Boolean)
        If Not Escreve Then Exit Sub
        If Not mOnVelvovoFile Then
            Try
                Dim WinLog As New EventLog
                WinLog.Source = mLogAppName
                WinLog.WriteEntry(info, type, eventID)
            Catch ex As Exception

            End Try
        Else
            Dim MyFile As FileStream = Nothing
            If Not File.Exists(mPercursoLog + mLogFileName + ".TXT") Then
                MyFile = File.Create(mPercursoLog + mLogFileName + ".TXT")
            Else
                MyFile = New FileStream(mPercursoLog + mLogFileName + ".TXT", FileMode.Append, FileAccess.Write)
            End If

            Dim Writer As New StreamWriter(MyFile)
            Writer.WriteLine(Date.Now + " " + info.ToString)
            Writer.Close()
            MyFile.Close()
        End If
    End Sub

#Region "Log de informação para o Log"
    ''' <summary>
    ''' Entries written here carry no event ID, so they are recorded with ID 0.
    ''' </summary>
    Private Sub Info(ByVal info As Object)
        If Not mOnVelvovoFile Then
            Try
                Dim WinLog As New EventLog
                WinLog.Source = mLogAppName
                WinLog.WriteEntry(info.ToString, EventLogEntryType.Information)
            Catch ex As Exception

            End Try
        Else
            Dim MyFile As FileStream = Nothing
            If Not File.Exists(mPercursoLog + mLogFileName + ".TXT") Then
                MyFile = File.Create(mPercursoLog + mLogFileName + ".TXT")
            Else
                MyFile = New FileStream(mPercursoLog + mLogFileName + ".TXT", FileMode.Append, FileAccess.Write)
            End If

            Dim Writer As New StreamWriter(MyFile)
            Writer.WriteLine(Date.Now + " " + info.ToString)
            Writer.Close()
            MyFile.Close()
        End If
    End Sub
#End Region
End Class
