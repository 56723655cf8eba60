Imports albeVex
Imports netDumbster.smtp

''' <summary>
''' cLog initialised from an INI section, its records in the log folder's files, read back
''' field by field, and SMTPSendLogs to a netDumbster server on 127.0.0.1.
''' </summary>
Public Class LogTests

    ' a cLog whose [Logging] section names a new log folder and the given extra keys
    Private Shared Function NewLog(ByRef szDir As String, ParamArray aszKeys() As String) As cLog
        ' Neither folder exists yet. The files found later show that logging creates the log
        ' folder.
        szDir = IO.Path.Combine(IO.Path.GetTempPath, "cLog" & Guid.NewGuid.ToString("N"), "Logs")
        ' GetTempFileName creates an empty file, which IniReader.Write then fills.
        Dim szIni As String = IO.Path.GetTempFileName
        IniReader.Write(szIni, "Logging", "LogDir", szDir)
        ' aszKeys is read as key/value pairs, so it must hold an even number of strings.
        For i As Integer = 0 To aszKeys.Length - 1 Step 2
            IniReader.Write(szIni, "Logging", aszKeys(i), aszKeys(i + 1))
        Next
        Dim oLog As New cLog
        ' 12 reappears as the module field of every record below.
        oLog.Init(cLog.PRODUCT.OTHER, 12, szIni, "Logging")
        Return oLog
    End Function

    Private Shared Function Lines(ByVal szDir As String, ByVal szFile As String) As String()
        Dim szPath As String = IO.Path.Combine(szDir, szFile)
        ' A missing log file gives an empty array, so Assert.Empty can stand for "nothing logged".
        Return If(IO.File.Exists(szPath), IO.File.ReadAllLines(szPath), New String() {})
    End Function

    <Fact>
    Public Sub EachLogTypeToItsFileAndReadBack()
        Dim szDir As String = Nothing
        Dim oLog As cLog = NewLog(szDir)
        ' The CRLF in the text becomes two spaces and the tab one space, keeping each record on
        ' one tab-separated line.
        Assert.True(oLog.elog(7, cLog.E_STATUS_TYPE.ST_VB, 53, cLog.E_STATUS_CONTEXT.SC_NET, 4, "File not found:" & vbCrLf & "a" & vbTab & "b"))
        Assert.True(oLog.slog(8, cLog.E_STATUS_TYPE.ST_USER, 1))
        Assert.True(oLog.alog(9, 2))
        Assert.True(oLog.dbelog(10, cLog.E_STATUS_TYPE.ST_DART, 3))

        Dim aszError() As String = Lines(szDir, "error.log")
        ' Both elog and dbelog write to error.log.
        Assert.Equal(2, aszError.Length)
        ' time, log type, module, function code, code context, status context, status type, status, text
        Dim aszFields() As String = aszError(0).Split(CChar(vbTab))
        Assert.True(Date.TryParse(aszFields(0), Nothing))
        Assert.Equal({"0", "12", "7", "4", "2", "1", "53", "File not found:  a b"}, aszFields.Skip(1))
        ' The dbelog record, given no contexts, carries code context 0 and status context 1 after
        ' function code 10.
        Assert.Equal({"10", "0", "1", "2", "3"}, aszError(1).Split(CChar(vbTab)).Skip(3).Take(5))
        ' Log type is 1 for status and 2 for activity; calls without contexts or text write 0s and
        ' an empty text.
        Assert.Equal({"1", "12", "8", "0", "0", "0", "1", ""}, Lines(szDir, "status.log").Single.Split(CChar(vbTab)).Skip(1))
        Assert.Equal({"2", "12", "9", "0", "0", "0", "2", ""}, Lines(szDir, "activity.log").Single.Split(CChar(vbTab)).Skip(1))
    End Sub

    <Fact>
    Public Sub VerboseSendsStatusToActivity()
        Dim szDir As String = Nothing
        Dim oLog As cLog = NewLog(szDir, "Verbose", "1")
        ' The CodeContext property is written into every later record, as field 5 below shows.
        oLog.CodeContext = 5
        oLog.slog(8, cLog.E_STATUS_TYPE.ST_USER, 1)
        oLog.dbslog(9, cLog.E_STATUS_TYPE.ST_VB, 2)
        oLog.elog(10, cLog.E_STATUS_TYPE.ST_VB, 3)
        ' With Verbose=1, slog and dbslog records go to activity.log under log type 2, and
        ' status.log stays absent.
        Assert.Empty(Lines(szDir, "status.log"))
        Assert.Equal({"2" & vbTab & "12" & vbTab & "8" & vbTab & "5", "2" & vbTab & "12" & vbTab & "9" & vbTab & "5"},
                     Lines(szDir, "activity.log").Select(Function(sz) String.Join(vbTab, sz.Split(CChar(vbTab)).Skip(1).Take(4))))
        ' elog still writes to error.log in verbose mode.
        Assert.Single(Lines(szDir, "error.log"))
    End Sub

    <Fact>
    Public Sub SMTPSendLogsDeliversToLoopback()
        ' A random port on the loopback address, so the test needs no outside mail server.
        Using oServer As SimpleSmtpServer = Configuration.Configure().WithAddress(Net.IPAddress.Loopback).WithRandomPort().Build()
            Dim szDir As String = Nothing
            Dim oLog As cLog = NewLog(szDir, "SMTPServer", "127.0.0.1", "SMTPPort", CStr(oServer.Configuration.Port), "MailTo", "support@example.com")
            ' With no log files written there is nothing to send, so the call returns False.
            Assert.False(oLog.SMTPSendLogs())       ' no logs yet
            oLog.elog(7, cLog.E_STATUS_TYPE.ST_VB, 53, cLog.E_STATUS_CONTEXT.SC_NET, 4, "disk full")
            oLog.alog(9, 2)
            Assert.True(oLog.SMTPSendLogs(0))
            Assert.True(oLog.SMTPSendLogs(1))
            Dim aMail() As SmtpMessage = oServer.ReceivedEmail
            ' Each SMTPSendLogs call delivers one message.
            Assert.Equal(2, aMail.Length)
            Assert.All(aMail, Sub(oMail) Assert.Equal("support@example.com", oMail.ToAddresses.Single.Address))
            ' method 0 attaches the error and the activity file, method 1 puts their text in the body
            Dim aParts() As SmtpMessagePart = aMail.Single(Function(oMail) oMail.MessageParts.Length > 1).MessageParts
            ' The first part is the body; parts 2 and 3 carry the two files.
            Assert.Equal(3, aParts.Length)
            Assert.Contains("filename=error.log", aParts(1).HeaderData)
            ' The attachment body begins with the first line of error.log.
            Assert.StartsWith(Lines(szDir, "error.log")(0), aParts(1).BodyData)
            Assert.Contains("filename=activity.log", aParts(2).HeaderData)
            Dim szBody As String = aMail.Single(Function(oMail) oMail.MessageParts.Length = 1).MessageParts(0).BodyData
            Assert.Contains("[error.log]", szBody)
            Assert.Contains("disk full", szBody)
        End Using
        ' This log's section names no SMTPServer.
        Dim oNone As cLog = NewLog(Nothing)
        oNone.alog(1, 1)
        Assert.False(oNone.SMTPSendLogs())           ' no mail server named
    End Sub

End Class
