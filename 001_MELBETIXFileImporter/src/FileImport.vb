' Runs as a Windows service that, on a timer, reads an ini file from the program folder, refreshes
' its endpoint URLs from a web service once per calendar day, and, when the current time is inside
' the configured window and a test URL answers "Success", hands each configured folder to DirInfo
' for importing. The timer handler drives the whole flow: it turns the timer off, loads the ini,
' syncs, checks the window and the site, imports, then sets the next interval from SleepDuration
' and turns the timer back on. All HTTP traffic goes through the shared SendHTTPRequest overloads.
' Those overloads use proxy settings that InitProxy caches in shared fields, so InitProxy must run
' before any request that needs the proxy. String operators follow Option Compare Text and ignore
' case, while String.Compare calls stay case-sensitive.
Option Compare Text

Imports System.ServiceProcess
Imports System.Windows.Forms
Imports System.Text
Imports System.Xml
Imports System.IO
Imports System.Net
Imports DataProtection


Partial Public Class FileImport
    Inherits System.ServiceProcess.ServiceBase

#Region " Component Designer generated code "

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer


    ''' <summary>
    ''' WithEvents lets the Handles clause on tmrFileImport_Elapsed bind to this timer. The designer
    ''' makes it fire one second after it is enabled, and each tick then replaces Interval with the
    ''' computed sleep.
    ''' </summary>
    Friend WithEvents tmrFileImport As System.Timers.Timer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.tmrFileImport = New System.Timers.Timer
        CType(Me.tmrFileImport, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'tmrFileImport
        '
        Me.tmrFileImport.Enabled = True
        Me.tmrFileImport.Interval = 1000
        '
        'FileImport
        '
        Me.ServiceName = "FileImport"
        CType(Me.tmrFileImport, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#End Region

    ''' <summary>
    ''' Proxy settings shared by every instance and by the shared SendHTTPRequest overloads.
    ''' InitProxy fills them and keeps them while user and password are non-blank, and an empty user
    ''' means no explicit proxy is set on requests.
    ''' </summary>
    Private Shared m_strProxyUser As String = ""
    Private Shared m_strProxyPass As String = ""
    Private Shared m_strProxyIPAddress As String = ""
    ''' <summary>
    ''' The port is kept as text and converted with CInt only when both an address and a port are
    ''' present.
    ''' </summary>
    Private Shared m_strProxyPort As String = ""

    '------------------------------------------------------------------
    'Declare member objects and variables
    '------------------------------------------------------------------
    Private m_objErrorHandler As Logger = New Logger
    ''' <summary>
    ''' Last run time as an HHMM number such as 1430, set by CanStartProcessing and used as the base
    ''' in NextRunTime.
    ''' </summary>
    Private m_lngLastRunTime As Long = 0
    ''' <summary>
    ''' Starts one day in the past, so the first CanStartProcessing call sees a gap of a whole day
    ''' and allows a run.
    ''' </summary>
    Private m_dtLastRun As System.DateTime = DateTime.Now.AddDays(-1)
    ''' <summary>
    ''' A second Logger alongside m_objErrorHandler; both receive the same IniFile object on every
    ''' tick.
    ''' </summary>
    Private m_objLogger As New Logger
    Private m_dtNextRunTime As DateTime
    ''' <summary>
    ''' Time of the last URL sync, compared in the timer handler so that the sync runs once per
    ''' calendar day.
    ''' </summary>
    Public m_dtTodayDate As DateTime

    ''' <summary>
    ''' Builds the timer through InitializeComponent; no settings are read until the first tick
    ''' loads the ini.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'UserService overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed components are released only on an explicit Dispose, while the base class
        ' cleanup runs in both cases.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' The main entry point for the process
    <MTAThread()> _
    Shared Sub Main()
        ' The process is started by the Service Control Manager. ServiceBase.Run blocks and passes
        ' start and stop requests to the FileImport instance until the service stops.
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' More than one user Service may run within the same process. To add
        ' another service to this process, change the following line to
        ' create a second service object. For example,
        '
        '   ServicesToRun = New System.ServiceProcess.ServiceBase () {New Service1, New MySecondUserService}
        '
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New FileImport}

        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub
    ''' <summary>
    ''' Runs one sync and one import directly, without the timer, the time-window check or the
    ''' TestSite check.
    ''' </summary>
    Private Sub test()
        Dim objIniFile As IniFile

        ' The path is joined by plain concatenation, so it relies on BaseDirectory ending with a
        ' path separator.
        objIniFile = New IniFile(System.AppDomain.CurrentDomain.BaseDirectory & "MELBETIX_FileImport.ini")
        SyncURL(objIniFile)
        ProcessFileImport(objIniFile)

    End Sub

#Region "Member Variables and Properties"


#End Region ' Member Variables and Properties

    '------------------------------------------------------------------
    'OnStart
    '
    '
    '------------------------------------------------------------------
    Protected Overrides Sub OnStart(ByVal args() As String)
        ' InitializeComponent already enables the timer; setting it again here also restarts it
        ' after OnStop.
        tmrFileImport.Enabled = True

    End Sub

    '------------------------------------------------------------------
    'OnStop
    '
    '
    '------------------------------------------------------------------
    Protected Overrides Sub OnStop()
        ' Stops further ticks, but a tick that is already running is not interrupted.
        tmrFileImport.Enabled = False
    End Sub

    '------------------------------------------------------------------
    'SleepDuration
    '
    '
    '------------------------------------------------------------------
    Private Function SleepDuration(ByRef objIniFile As IniFile) As Long
        ' Returns the milliseconds until the next tick. With Interval 0 the service wakes once a
        ' day at StartTime. Otherwise it wakes Interval minutes later when that lands inside the
        ' window, or one minute past the next window start. Example with Start 0800, End 1700 and
        ' Interval 30: at 10:00 the next tick is at 10:30, a 30-minute wait. At 06:00 the
        ' candidate 06:30 is before the start, so the wait is 90 + 30 + 1 = 121 minutes, waking at
        ' 08:01.
        Dim dtEndTime As DateTime
        Dim dtStartTime As DateTime
        Dim dtCurrentTime As DateTime
        Dim lngHour As Short
        Dim lngMin As Short
        Dim lngEndHour As Short
        Dim lngEndMin As Short
        Dim lngWaitInterval As Long

        Try
            ' StartTime and EndTime are read as HHMM. The first two characters are the hour and
            ' the last two the minute, so "0830" becomes 8 and 30. A non-numeric value, or an ini
            ' that could not be read, goes to the Catch below.
            lngHour = Convert.ToInt16(Left(objIniFile.StartTime, 2))
            lngMin = Convert.ToInt16(Right(objIniFile.StartTime, 2))
            lngEndHour = Convert.ToInt16(Left(objIniFile.EndTime, 2))
            lngEndMin = Convert.ToInt16(Right(objIniFile.EndTime, 2))
            ' Both times are built on today's date; the branches below move one of them by a day
            ' when the window crosses midnight.
            dtStartTime = DateTime.Today.AddHours(lngHour).AddMinutes(lngMin)
            dtEndTime = DateTime.Today.AddHours(lngEndHour).AddMinutes(lngEndMin)
            dtCurrentTime = DateTime.Now

            ' The seconds and their fractions are dropped so that DateDiff in minutes against the
            ' whole-minute start and end times gives exact counts.
            dtCurrentTime = dtCurrentTime.AddTicks(-(dtCurrentTime.Ticks Mod TimeSpan.TicksPerMinute))

            'if End<Start (End is the next day), use the date of tomorrow
            If lngEndHour < lngHour Then

                ' Overnight window example with Start 2200 and End 0600. At 03:00 the start moves
                ' back to yesterday 22:00, giving a window from yesterday 22:00 to today 06:00. At
                ' 23:00 the end moves forward to tomorrow 06:00.
                If DateTime.Compare(dtStartTime, dtCurrentTime) > 0 Then
                    'Current Time has not reached dtStartTime
                    dtStartTime = dtStartTime.AddDays(-1)
                Else
                    dtEndTime = dtEndTime.AddDays(1)
                End If
            ElseIf lngEndHour = lngHour And lngEndMin < lngMin Then
                ' The same hour with an earlier end minute, such as 2230 to 2215, is also treated
                ' as crossing midnight and is handled like the branch above.
                If DateTime.Compare(dtStartTime, dtCurrentTime) > 0 Then
                    'Current Time has not reached dtStartTime
                    dtStartTime = dtStartTime.AddDays(-1)
                Else
                    dtEndTime = dtEndTime.AddDays(1)
                End If
            End If

            'compute next interval
            If objIniFile.Interval = 0 Then
                'sleep till the start time, today's when it is still to come, else tomorrow's
                If DateTime.Compare(dtCurrentTime, dtStartTime) >= 0 Then dtStartTime = dtStartTime.AddDays(1)
                ' Interval 0 example with Start 0800: at 09:00 today's start has passed, so the
                ' wait runs to tomorrow 08:00, which is 1380 minutes.
                lngWaitInterval = DateDiff(DateInterval.Minute, dtCurrentTime, dtStartTime)
            Else
                ' dtCurrentTime now holds the candidate time of the next tick, and the three cases
                ' below test it against the window.
                dtCurrentTime = dtCurrentTime.AddMinutes(objIniFile.Interval)
                ' A candidate exactly at the end time still counts as inside. Example with Start
                ' 0800, End 1700 and Interval 30 at 16:45: the candidate 17:15 is past the end.
                ' DateDiff is measured from that candidate, so Interval is added back and the wait
                ' becomes 885 + 30 + 1 = 916 minutes, waking at 08:01 the next day.
                If DateTime.Compare(dtCurrentTime, dtStartTime) >= 0 And DateTime.Compare(dtCurrentTime, dtEndTime) <= 0 Then
                    lngWaitInterval = objIniFile.Interval
                ElseIf DateTime.Compare(dtCurrentTime, dtEndTime) >= 0 Then
                    'new interval to run the next day (interval + 1 to round off the fraction)
                    lngWaitInterval = DateDiff(DateInterval.Minute, dtCurrentTime, DateAdd(DateInterval.Day, 1, dtStartTime)) + objIniFile.Interval + 1
                Else
                    'no adjustment needed, add + 1 to round off the fraction
                    lngWaitInterval = DateDiff(DateInterval.Minute, dtCurrentTime, dtStartTime) + objIniFile.Interval + 1
                End If

            End If
            'Return in Millisecond-Timer works in milliseconds
            lngWaitInterval = lngWaitInterval * 60000
        Catch ex As Exception
            ' Any failure, including an ini object that was never created, gives a 30-second
            ' retry. The value is already in milliseconds and is not multiplied.
            lngWaitInterval = 30000
        End Try

        Return lngWaitInterval

    End Function

    '------------------------------------------------------------------
    'IsInInterval
    '
    '
    '------------------------------------------------------------------
    Private Function IsInInterval(ByRef objIniFile As IniFile) As Boolean
        ' Tells whether the current moment lies between StartTime and EndTime, both ends
        ' inclusive, using the same HHMM parsing and midnight handling as SleepDuration. Unlike
        ' SleepDuration it keeps the seconds and has no Try block. At 17:00:30 with End 1700 it
        ' returns False, and a non-numeric time throws to the timer handler, which logs it.
        Dim dtEndTime As DateTime
        Dim dtStartTime As DateTime
        Dim dtCurrentTime As DateTime
        Dim lngHour As Short
        Dim lngMin As Short
        Dim lngEndHour As Short
        Dim lngEndMin As Short
        Dim blnInInterval As Boolean

        lngHour = Convert.ToInt16(Left(objIniFile.StartTime, 2))
        lngMin = Convert.ToInt16(Right(objIniFile.StartTime, 2))
        lngEndHour = Convert.ToInt16(Left(objIniFile.EndTime, 2))
        lngEndMin = Convert.ToInt16(Right(objIniFile.EndTime, 2))
        dtStartTime = DateTime.Today.AddHours(lngHour).AddMinutes(lngMin)
        dtEndTime = DateTime.Today.AddHours(lngEndHour).AddMinutes(lngEndMin)
        dtCurrentTime = DateTime.Now
        'if End<Start (End is the next day), use the date of tomorrow
        If lngEndHour < lngHour Then

            If DateTime.Compare(dtStartTime, dtCurrentTime) > 0 Then
                'Current Time has not reached dtStartTime
                dtStartTime = dtStartTime.AddDays(-1)
            Else
                dtEndTime = dtEndTime.AddDays(1)
            End If
        ElseIf lngEndHour = lngHour And lngEndMin < lngMin Then
            If DateTime.Compare(dtStartTime, dtCurrentTime) > 0 Then
                'Current Time has not reached dtStartTime
                dtStartTime = dtStartTime.AddDays(-1)
            Else
                dtEndTime = dtEndTime.AddDays(1)
            End If
        End If
        If DateTime.Compare(dtCurrentTime, dtStartTime) >= 0 And DateTime.Compare(dtCurrentTime, dtEndTime) <= 0 Then

            blnInInterval = True
        Else

            blnInInterval = False

        End If

        Return blnInInterval

    End Function

    '------------------------------------------------------------------
    'TestSite
    '
    '
    '------------------------------------------------------------------
    Private Function TestSite(ByRef objIniFile As IniFile) As Boolean

        ' The site counts as reachable only when the response body from TestURL equals "Success".
        ' Option Compare Text makes that match ignore case, and any request error counts as
        ' unreachable.
        Try

            TestSite = (SendHTTPRequest(objIniFile.TestURL) = "Success")

        Catch ex As Exception

            TestSite = False

        End Try
    End Function

    '------------------------------------------------------------------
    'GetURL
    'Receives XMLObj and returns URL for ID sent from Web Service
    '------------------------------------------------------------------
    Private Function GetURL(ByVal objXML As XmlDocument, ByVal intID As Integer) As String

        ' Selects the first url element anywhere in the document whose id attribute equals intID,
        ' for example //url[@id=47], and returns its trimmed text. A missing node or an XPath
        ' error gives an empty string, which SyncURL treats as unusable.
        Dim objNode As XmlNode

        Try
            objNode = objXML.SelectSingleNode(String.Format("//url[@id={0}]", intID))
            If objNode Is Nothing Then
                Return ""
            Else
                Return Trim(objNode.InnerText)
            End If
        Catch ex As Exception
            Return ""
        Finally
            objNode = Nothing
        End Try
    End Function

    '------------------------------------------------------------------
    'SyncURL
    'sync ini with the URLs from the web service
    '------------------------------------------------------------------
    Public Function SyncURL(ByRef objIniFile As IniFile) As Boolean
        ' Fetches a URL list from the address stored under Sync/URL. When the entries with ids 0,
        ' 47, 45 and 13 are all non-blank, it writes them back to the ini together with id 46,
        ' which may be blank. Id 0 replaces the sync address itself, so the next sync reads from
        ' the new address. Exceptions are logged, and the function then ends with its default
        ' value of False.
        Dim i As Integer
        Dim objXML As XmlDocument

        Try
            Dim idCNF, idEmail, idLookup, idWebSVC, idLookupURL As String

            objXML = New XmlDocument
            i = 0

            'Sync WebServices
            idWebSVC = Trim(objIniFile.GetString("Sync", "URL", ""))
            ' Len returns 0 for an empty address, which converts to False and skips the request
            ' entirely.
            If Len(idWebSVC) Then
                ' A response that is not well-formed XML makes LoadXml throw and ends in the
                ' Catch, leaving the ini unchanged.
                objXML.LoadXml(SendHTTPRequest(idWebSVC))
                If Not IsError(objXML) Then 'can read from it so update everything
                    ' i is still 0 here, so this reads the entry with id 0.
                    idWebSVC = GetURL(objXML, i) 'web service
                    idCNF = GetURL(objXML, 47) 'importer config
                    idLookup = GetURL(objXML, 45)
                    idEmail = GetURL(objXML, 13) 'email
                    idLookupURL = GetURL(objXML, 46)

                    ' All four required values must be present before any is written, so a
                    ' response missing one of them changes nothing in the ini.
                    If idWebSVC.Trim.Length > 0 And idCNF.Trim.Length > 0 And idLookup.Trim.Length > 0 And idEmail.Trim.Length > 0 Then
                        objIniFile.WriteString("Sync", "URL", idWebSVC)
                        objIniFile.WriteString("General", "url", idCNF)
                        objIniFile.WriteString("General", "TestURL", idLookup)
                        objIniFile.WriteString("General", "LookupURL", idLookupURL)
                        objIniFile.WriteString("E-mail", "url", idEmail)
                    End If
                End If
            End If
            ' True only means no exception occurred; it is also returned when the request was
            ' skipped or a value was missing.
            Return True
        Catch ex As Exception
            m_objLogger.LogStatus("(100) " & ex.ToString, False, "", "", "")
            'no error popups - running on server
        Finally
            objXML = Nothing 'get rid of it
        End Try
    End Function

    '------------------------------------------------------------------
    'tmrFileImport_Elapsed
    '
    '
    '------------------------------------------------------------------
    Private Sub tmrFileImport_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles tmrFileImport.Elapsed
        '-------------------------
        'Timer to run the FileImport process
        '-------------------------
        Dim objIniFile As IniFile
        ' Each tick runs the whole cycle: proxy setup, loading and validating the ini, the daily
        ' URL sync, the window and site checks, then the import. Whatever fails, the Finally block
        ' sets the next wait from SleepDuration and turns the timer back on, so the service keeps
        ' its schedule.
        Dim strMessage As String
        Dim strLogging As New StringBuilder

        Try
            ' The timer is turned off first because System.Timers.Timer raises Elapsed on
            ' thread-pool threads. A cycle longer than the interval would otherwise start a second
            ' cycle that overlaps the first.
            tmrFileImport.Enabled = False
            ' Logs a line of 50 asterisks as a separator; the same builder is logged again at the
            ' end of the cycle.
            m_objLogger.LogStatus(strLogging.Append("*"c, 50).ToString, False, "", "", "")
            m_objLogger.LogStatus("Starting interval", False, "", "", "")
            ' Proxy settings are loaded before any HTTP call in this cycle; after a complete load
            ' they stay cached in the shared fields.
            InitProxy()
            '-------------------------
            '1 - get reference to inifile class
            'once per interval in case it has changed
            '-------------------------
            objIniFile = New IniFile(IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "MELBETIX_FileImport.ini"))
            ' Both loggers get the freshly read ini, so their settings follow edits made between
            ' ticks.
            m_objLogger.objIniFile = objIniFile
            m_objErrorHandler.objIniFile = objIniFile
            ' An invalid ini ends the cycle in the Catch, which logs ValidationError, and the
            ' Finally block still schedules the next tick.
            If Not objIniFile.IsValid Then
                Throw New Exception(objIniFile.ValidationError)
            End If

            '-------------------------
            '2 - check for a new day
            '-------------------------
            If m_dtTodayDate = #12:00:00 AM# Then 'first time running - set to today
                ' A Date field starts at its default value, which equals #12:00:00 AM#, so the
                ' first tick stores now and syncs. Later ticks sync again once DateDiff counts a
                ' calendar-date boundary: a sync on Monday is next repeated on the first tick on
                ' Tuesday.
                m_dtTodayDate = Now
                'sync ini
                SyncURL(objIniFile)
            Else
                'Is it the first time running for a new day? If yes then Sync the URIs with the webserver
                If DateDiff(DateInterval.Day, m_dtTodayDate, Now) >= 1 Then
                    'set today date
                    m_dtTodayDate = Now
                    'sync ini
                    SyncURL(objIniFile)
                End If
            End If

            '-------------------------
            '3 - see if we are in the interval range
            '-------------------------
            If IsInInterval(objIniFile) Then
                ' Outside the window the cycle only reschedules. When the test URL fails, no
                ' folder is processed and a communication error is logged for this cycle.
                If TestSite(objIniFile) Then
                    ProcessFileImport(objIniFile)
                Else
                    m_objLogger.LogStatus("Communication Error - There was a communication error that prevented the file to be uploaded to GoFileRoom. ", True, "Ensure Internet and network connectivity is operational.  See if the next scheduled interval successfully uploads the file. If not, restart the InSource WorkFlow Manager Importer service to reattempt the upload. If error persists, contact InSource WorkFlow Manager Support.", "N/A", "Cannot communicate with the InSource WorkFlow Manager server.")
                End If
            End If

        Catch ex As Exception
            ' Errors from any step, including time-parsing failures in IsInInterval, are logged
            ' here rather than stopping the service.
            m_objLogger.LogStatus("(100) " & ex.ToString, True, "", "", "")

        Finally
            ' If the ini object was never created, SleepDuration fails inside its own Try and
            ' returns 30 seconds.
            tmrFileImport.Interval = SleepDuration(objIniFile)
            ' Passing True makes GetTotalMemory force a full garbage collection before it returns.
            GC.GetTotalMemory(True) 'cleanup
            ' Interval is in milliseconds, so dividing by 60000 reports minutes; for example,
            ' 1800000 becomes 30.
            strMessage = "Interval complete - Sleeping for " & Convert.ToString(tmrFileImport.Interval / 60000) & " minutes"
            'throw away objects if built
            m_objLogger.LogStatus(strMessage, False, "", "", "")
            m_objLogger.LogStatus(strLogging.ToString, False, "", "", "")

            objIniFile = Nothing
            strLogging = Nothing
            ' Turning the timer on last means the count toward the next tick starts with the new
            ' Interval already set.
            tmrFileImport.Enabled = True


        End Try

    End Sub

    '------------------------------------------------------------------
    'ValidateINIFile
    '
    ' errors:
    ' 502 - Folders is 0
    ' 503 - url is blank 
    ' 504 - Start is blank
    ' 505 - End is blank
    ' 506 - Interval is blank
    ' 507 - Start Time should be between 1- 2400
    ' 508 - End time should be between 1-2400
    ' 509 - Interval should be between 1-1440
    ' 510 - Start time should be less than end time
    ' 511 - Error interval calculation
    ' 512 - MELBETIXUid is blank
    ' 513 - MELBETIXPwd is blank
    ' 514 - customer_address is blank
    ' 515 - url is blank
    ' 516 - Folder value in exclude is blank
    ' 517 - Folder# is blank
    ' 518 - CheckSubFolder is blank
    ' 519 - MELBETIXDrawerID is blank
    ' 520 - MELBETIXCabinetID is blank
    ' 521 - ScriptName is blank
    ' 522 - ScriptFunction is blank
    ' 523 - Zip is blank
    ' 524 - ZipDir is blank
    ' 525 - DoneAction is blank
    ' 526 - DoneMoveDir is blank
    ' 527 - ErrorAction is blank
    ' 528 - ErrorMoveDir is blank
    ' 529 - Can not read the INI file
    ' 530 - Can not get current time
    ' 531 - Can not get next run time
    ' 532 - Error can not start processing
    ' 534 - Error accured
    ' 535 - Error in ProcessFileImport
    '------------------------------------------------------------------
    Private Function ValidateINIFile() As Boolean
        '------------------------------------------------------------------
        'Function to validate INI file. If error, Writes to Event log
        '------------------------------------------------------------------
        Dim strINIFilePath As String = System.AppDomain.CurrentDomain.BaseDirectory
        ' Checks the General, E-mail, Exclude and per-folder settings of the ini and logs a
        ' numbered error for each problem found. A missing General or E-mail value stops at the
        ' first failure with Exit Function, which returns the default False. The Exclude and
        ' folder checks go through every entry and log each problem before returning the combined
        ' result.
        Dim objINIFile As IniFile
        Dim intMaxFolders As Integer
        Dim blnValid As Boolean
        Dim shtIndex As Short
        Dim intTotalExFolders As Integer
        '-------------------------
        'MELBETIX_FileImport.INI Values
        '-------------------------
        Dim strCheckSubFolder As String
        Dim strCustEmail As String
        Dim strDoneAction As String
        Dim strDoneDir As String
        Dim strErrAction As String
        Dim strErrDir As String
        Dim strExclude As String
        Dim strFolder As String = String.Empty
        Dim strMELBETIXDrawerID As String
        Dim strMELBETIXCabinetID As String
        Dim strScriptName As String
        Dim strScriptFunction As String
        Dim strZip As String
        Dim strZipDir As String
        Dim strEMailURL As String
        Dim strMELBETIXUser As String
        Dim strMELBETIXPwd As String
        Dim strMsgText As String = String.Empty
        Dim strINIValue As String

        Try

            blnValid = True
            strINIFilePath = strINIFilePath & "\MELBETIX_FileImport.ini"
            objINIFile = New IniFile(strINIFilePath)
            '-------------------------
            'Default Section Folders Value
            '-------------------------
            intMaxFolders = objINIFile.GetInteger("General", "Folders", 0)
            ' A folder count of 0, which is also the default when the key is absent, fails
            ' validation.
            If intMaxFolders = 0 Then
                blnValid = False
                strMsgText = String.Format("Error Reading INI file. {0}-{1} returned 0.", "General", "Folders")
                m_objErrorHandler.LogError(502, strMsgText)
                Exit Function
            End If
            ' Total Exclude directories
            intTotalExFolders = objINIFile.GetInteger("General", "TotalExcludeFolders", 0)

            'Read other General values
            strEMailURL = objINIFile.GetString("General", "url", "")
            If strEMailURL.Trim.Length = 0 Then
                blnValid = False
                strMsgText = String.Format("Error Reading INI file. {0}-{1} returned blank.", "General", "url")
                m_objErrorHandler.LogError(503, strMsgText)
                Exit Function
            End If

            strINIValue = objINIFile.GetString("General", "Start", "")
            If strINIValue.Trim.Length = 0 Then
                blnValid = False
                strMsgText = String.Format("Error Reading INI file. {0}-{1} returned blank.", "General", "Start")
                m_objErrorHandler.LogError(504, strMsgText)
                Exit Function
            End If
            Dim strEnd As String
            Dim strInterval As String


            ' End and Interval default to "0", so a missing key passes the blank check. A missing
            ' End then fails the range check below, while a missing Interval is accepted as 0.
            strEnd = objINIFile.GetString("General", "End", "0")
            If strEnd.Trim.Length = 0 Then
                blnValid = False
                strMsgText = String.Format("Error Reading INI file. {0}-{1} returned blank.", "General", "End")
                m_objErrorHandler.LogError(505, strMsgText)
                Exit Function
            End If

            strInterval = objINIFile.GetString("General", "Interval", "0")
            If strInterval.Trim.Length = 0 Then
                blnValid = False
                strMsgText = String.Format("Error Reading INI file. {0}-{1} returned blank.", "General", "Interval")
                m_objErrorHandler.LogError(506, strMsgText)
                Exit Function
            End If
            Try
                ' Times are compared as HHMM numbers, so "0830" counts as 830 and must lie between
                ' 1 and 2400.
                If Convert.ToInt64(strINIValue) < 1 Or Convert.ToInt64(strINIValue) > 2400 Then
                    blnValid = False
                    strMsgText = String.Format("Start time should be between 1-2400")
                    m_objErrorHandler.LogError(507, strMsgText)
                    Exit Function
                End If
                If Convert.ToInt64(strEnd) < 1 Or Convert.ToInt64(strEnd) > 2400 Then
                    blnValid = False
                    strMsgText = String.Format("End time should be between 1-2400")
                    m_objErrorHandler.LogError(508, strMsgText)
                    Exit Function
                End If
                ' An interval of 0 is allowed as the once-a-day mode; any other value must be
                ' between 1 and 1440 minutes.
                If (Convert.ToInt64(strInterval) < 1 Or Convert.ToInt64(strInterval) > 1440) And Not Convert.ToInt64(strInterval) = 0 Then
                    blnValid = False
                    strMsgText = String.Format("Interval should be between 1-1440")
                    m_objErrorHandler.LogError(509, strMsgText)
                    Exit Function
                End If

                ' Compared as numbers, start must not exceed end: 0800 to 1700 passes, while 2200
                ' to 0600 is rejected here.
                If Convert.ToInt64(strINIValue) > Convert.ToInt64(strEnd) Then
                    blnValid = False
                    strMsgText = String.Format("Start time should be less than end time")
                    m_objErrorHandler.LogError(510, strMsgText)
                    Exit Function
                End If
            Catch ex As Exception
                strMsgText = String.Format("Error in interval calculation. Please make sure all time values are numeric. -ValidateINIFile-{0}", ex.ToString)
                m_objErrorHandler.LogError(511, strMsgText)
            End Try

            '-------------------------
            'GoFileRoom Section 
            '-------------------------
            strMELBETIXUser = objINIFile.GetString("General", "MELBETIXUid", "")
            If strMELBETIXUser.Trim.Length = 0 Then
                blnValid = False
                strMsgText = String.Empty
                strMsgText = String.Format("Error Reading INI file. {0}-{1} returned blank.", "General", "MELBETIXUid")
                m_objErrorHandler.LogError(512, strMsgText)
                Exit Function
            End If

            strMELBETIXPwd = objINIFile.GetString("General", "MELBETIXPwd", "")
            If strMELBETIXPwd.Trim.Length = 0 Then
                blnValid = False
                strMsgText = String.Format("Error Reading INI file. {0}-{1} returned blank.", "General", "MELBETIXPwd")
                m_objErrorHandler.LogError(513, strMsgText)
                Exit Function
            End If

            '-------------------------
            'Email Section
            'Default Email Message 
            '-------------------------
            strCustEmail = objINIFile.GetString("E-mail", "customer_address", "")
            If strCustEmail.Trim.Length = 0 Then
                blnValid = False
                strMsgText = String.Format("Error Reading INI file. {0}-{1} returned blank.", "E-mail", "customer_address")
                m_objErrorHandler.LogError(514, strMsgText)
                Exit Function
            End If

            strEMailURL = objINIFile.GetString("E-mail", "url", "")
            If strEMailURL.Trim.Length = 0 Then
                blnValid = False
                strMsgText = String.Format("Error Reading INI file. {0}-{1} returned blank.", "E-mail", "url")
                m_objErrorHandler.LogError(515, strMsgText)
                Exit Function
            End If

            '-------------------------
            'Folder section
            '-------------------------
            For shtIndex = 1 To intTotalExFolders
                ' Exclude entries are read as keys Folder1 to FolderN of the Exclude section,
                ' where N is TotalExcludeFolders, and a count of 0 skips this loop.
                strFolder = "Folder" & shtIndex.ToString
                strExclude = objINIFile.GetString("Exclude", strFolder, "")
                If strExclude.Trim.Length = 0 Then
                    blnValid = False
                    strMsgText = String.Format("Error Reading INI file. {0}-{1} returned blank.", "Exclude", strFolder)
                    m_objErrorHandler.LogError(516, strMsgText)
                End If
            Next

            ' Each folder has its own section named Folder1, Folder2 and so on up to the Folders
            ' count. Every key is checked and every problem is logged, so one bad folder reports
            ' all of its problems at once.
            For shtIndex = 1 To intMaxFolders
                strFolder = "Folder" & shtIndex.ToString

                strINIValue = objINIFile.GetString(strFolder, "Folder", "")
                ' Flag and action values are trimmed and uppercased, so "true", " True " and
                ' "TRUE" all pass the checks below. A missing CheckSubFolder or Zip key defaults
                ' to False.
                strCheckSubFolder = objINIFile.GetString(strFolder, "CheckSubFolder", "False").ToUpper.Trim
                strMELBETIXDrawerID = objINIFile.GetString(strFolder, "MELBETIXDrawerID", "")
                strMELBETIXCabinetID = objINIFile.GetString(strFolder, "MELBETIXCabinetID", "")
                strScriptName = objINIFile.GetString(strFolder, "ScriptName", "")
                strScriptFunction = objINIFile.GetString(strFolder, "ScriptFunction", "")
                strZip = objINIFile.GetString(strFolder, "Zip", "False").ToUpper.Trim
                strZipDir = objINIFile.GetString(strFolder, "ZipDir", "")
                strDoneAction = objINIFile.GetString(strFolder, "DoneAction", "").ToUpper.Trim
                strDoneDir = objINIFile.GetString(strFolder, "DoneMoveDir", "")
                strErrAction = objINIFile.GetString(strFolder, "ErrorAction", "").ToUpper.Trim
                strErrDir = objINIFile.GetString(strFolder, "ErrorMoveDir", "")

                If strINIValue.Trim.Length = 0 Then
                    blnValid = False
                    strMsgText = String.Format("Error Reading INI file. {0}-{1} returned blank.", strFolder, "Folder")
                    m_objErrorHandler.LogError(517, strMsgText)
                End If

                If (String.Compare(strCheckSubFolder, "TRUE") <> 0) And (String.Compare(strCheckSubFolder, "FALSE") <> 0) Then
                    blnValid = False
                    strMsgText = String.Format("Error Reading INI file. {0}-{1} returned blank.", strFolder, "CheckSubFolder")
                    m_objErrorHandler.LogError(518, strMsgText)
                End If

                If strMELBETIXDrawerID.Trim.Length = 0 Then
                    blnValid = False
                    strMsgText = String.Format("Error Reading INI file. {0}-{1} returned blank.", strFolder, "MELBETIXDrawerID")
                    m_objErrorHandler.LogError(519, strMsgText)
                End If

                If strMELBETIXCabinetID.Trim.Length = 0 Then
                    blnValid = False
                    strMsgText = String.Format("Error Reading INI file. {0}-{1} returned blank.", strFolder, "MELBETIXCabinetID")
                    m_objErrorHandler.LogError(520, strMsgText)
                End If

                If strScriptName.Trim.Length = 0 Then
                    blnValid = False
                    strMsgText = String.Format("Error Reading INI file. {0}-{1} returned blank.", strFolder, "ScriptName")
                    m_objErrorHandler.LogError(521, strMsgText)
                End If

                If strScriptFunction.Trim.Length = 0 Then
                    blnValid = False
                    strMsgText = String.Format("Error Reading INI file. {0}-{1} returned blank.", strFolder, "ScriptFunction")
                    m_objErrorHandler.LogError(522, strMsgText)
                End If

                If (String.Compare(strZip, "TRUE") <> 0) And (String.Compare(strZip, "FALSE") <> 0) Then
                    blnValid = False
                    strMsgText = String.Format("Error Reading INI file. {0}-{1} returned blank.", strFolder, "Zip")
                    m_objErrorHandler.LogError(523, strMsgText)
                End If

                ' ZipDir is required only when Zip is TRUE.
                If String.Compare(strZip, "TRUE") = 0 And strZipDir.Trim.Length = 0 Then
                    blnValid = False
                    strMsgText = String.Format("Error Reading INI file. {0}-{1} returned blank.", strFolder, "ZipDir")
                    m_objErrorHandler.LogError(524, strMsgText)
                End If

                ' Done and error actions must each be MOVE, DELETE, RENAME or LEAVE, and a move
                ' directory is required only for MOVE.
                If (String.Compare(strDoneAction, "MOVE") <> 0) And (String.Compare(strDoneAction, "DELETE") <> 0) And (String.Compare(strDoneAction, "RENAME") <> 0) And (String.Compare(strDoneAction, "LEAVE") <> 0) Then
                    blnValid = False
                    strMsgText = String.Format("Error Reading INI file. {0}-{1} returned blank.", strFolder, "DoneAction")
                    m_objErrorHandler.LogError(525, strMsgText)
                End If

                If String.Compare(strDoneAction, "MOVE") = 0 And strDoneDir.Trim.Length = 0 Then
                    blnValid = False
                    strMsgText = String.Format("Error Reading INI file. {0}-{1} returned blank.", strFolder, "DoneMoveDir")
                    m_objErrorHandler.LogError(526, strMsgText)
                End If

                If (String.Compare(strErrAction, "MOVE") <> 0) And (String.Compare(strErrAction, "DELETE") <> 0) And (String.Compare(strErrAction, "RENAME") <> 0) And (String.Compare(strErrAction, "LEAVE") <> 0) Then
                    blnValid = False
                    strMsgText = String.Format("Error Reading INI file. {0}-{1} returned blank.", strFolder, "ErrorAction")
                    m_objErrorHandler.LogError(527, strMsgText)
                End If

                If String.Compare(strErrAction, "MOVE") = 0 And strErrDir.Trim.Length = 0 Then
                    blnValid = False
                    strMsgText = String.Format("Error Reading INI file. {0}-{1} returned blank.", strFolder, "ErrorMoveDir")
                    m_objErrorHandler.LogError(528, strMsgText)
                End If
            Next
            ' Reached only after every check has run; the result is False if any exclude entry or
            ' folder setting failed.
            Return blnValid
        Catch ex As Exception

            strMsgText = String.Format("Error Reading INI file. -ValidateINIFile-{0}", ex.ToString)
            m_objErrorHandler.LogError(529, strMsgText)

        Finally
            objINIFile = Nothing

        End Try

    End Function

    '------------------------------------------------------------------
    'GetCurrentTime()
    'Get the current time in hh:mm String format
    '------------------------------------------------------------------
    Private Function GetCurrentTime() As Long

        ' Returns the clock time as an HHMM number by padding the hour and the minute to two
        ' digits and joining them. So 14:05 gives 1405, and 00:07 gives "0007", which converts to
        ' 7.
        Try
            Dim strCurrentTimeHr As String
            Dim strCurrentTimeMin As String
            Dim strCurrentTime As String
            strCurrentTimeHr = String.Format("{0:00}", Date.Now.Hour)
            strCurrentTimeMin = String.Format("{0:00}", Date.Now.Minute)
            strCurrentTime = strCurrentTimeHr & strCurrentTimeMin
            Return CLng(strCurrentTime)

        Catch ex As Exception

            'Write to Event Log
            m_objErrorHandler.LogError(530, ex.ToString)
            ' The failure is logged and also rethrown, so the caller cannot go on without a time.
            Throw New Exception("Error getting current time " & ex.ToString)

        End Try

    End Function

    '------------------------------------------------------------------
    'NextRunTime()
    'Get Next Run Time in hh:mm String format
    '------------------------------------------------------------------
    Private Function NextRunTime() As Long
        ' Adds the configured interval to m_lngLastRunTime in HHMM form. The hour part contributes
        ' interval / 60 * 100 and the minute part interval Mod 60. With Interval 120 and a last
        ' run at 900 the result is 900 + 200 + 0 = 1100. With Interval 0 the result is just the
        ' Start value.
        Dim strConfigFile As String = System.AppDomain.CurrentDomain.BaseDirectory

        Try
            Dim lngNextRunTime As Long
            Dim objInifile As IniFile
            Dim lngInterval As Long
            Dim lngHours As Long
            Dim lngMin As Long
            Dim lngStartHr As Long
            strConfigFile = strConfigFile & "\MELBETIX_FileImport.ini"
            objInifile = New IniFile(strConfigFile)

            ' Here a missing Interval defaults to 10 minutes and a missing Start to 0.
            lngInterval = Convert.ToInt64(objInifile.GetString("General", "Interval", "10"))
            lngStartHr = Convert.ToInt64(objInifile.GetString("General", "Start", "0"))

            If lngInterval = 0 Then
                lngNextRunTime = lngStartHr
            Else
                If (lngInterval >= 60) Then
                    ' / is floating-point division in VB, so CType rounds the scaled result to a
                    ' Long.
                    lngHours = CType((lngInterval / 60 * 100), Long)
                Else
                    lngHours = 0
                End If
                'appending minutes at the end
                lngMin = lngInterval Mod 60

                'Add the two to get next run time
                objInifile = Nothing
                lngNextRunTime = m_lngLastRunTime + lngHours + lngMin

            End If

            Return lngNextRunTime

        Catch ex As Exception

            m_objErrorHandler.LogError(531, ex.ToString)
            ' Logged under 531 and rethrown with the original exception text appended.
            Throw New Exception("Error getting Next Run Time" & ex.ToString)

        End Try

    End Function

    '------------------------------------------------------------------
    'CanStartProcessing()
    'Decide if we can start the processing for next run
    '------------------------------------------------------------------
    Private Function CanStartProcessing() As Boolean
        ' Decides whether a run may start. When it allows one, it records the run in m_dtLastRun
        ' and m_lngLastRunTime and passes the next expected HHMM time to m_objErrorHandler. A
        ' non-zero Days count in the gap since m_dtLastRun converts to True, so a run is allowed
        ' once at least a whole day has passed. Because that field starts one day back, the first
        ' call returns True.
        Dim strConfigFile As String = System.AppDomain.CurrentDomain.BaseDirectory
        Dim objInifile As IniFile

        Try
            Dim strStartTime As String
            Dim strEndTime As String
            Dim lngStartTime As Long
            Dim lngEndTime As Long
            Dim lngCurrentTime As Long
            Dim blnNewDate As Boolean
            Dim tsTimeDiff As TimeSpan
            strConfigFile = strConfigFile & "\MELBETIX_FileImport.ini"
            objInifile = New IniFile(strConfigFile)

            strStartTime = objInifile.GetString("General", "Start", "0")
            strEndTime = objInifile.GetString("General", "End", "0")
            lngStartTime = Convert.ToInt64(strStartTime)
            lngEndTime = Convert.ToInt64(strEndTime)
            ' GetCurrentTime yields an HHMM number, so it can be compared directly with the Start
            ' and End values, for example 1405 against 800 and 1700.
            lngCurrentTime = GetCurrentTime()

            If blnNewDate = False Then
                tsTimeDiff = DateTime.Now.Subtract(m_dtLastRun) 'give last run time to the default value set in the class
                If tsTimeDiff.Days Then
                    m_dtLastRun = DateTime.Now
                    m_lngLastRunTime = lngCurrentTime
                    m_objErrorHandler.NextRunTime = lngStartTime
                    Return True
                Else
                    Return False
                End If
            End If
            If ((lngStartTime <= lngCurrentTime) And (lngEndTime >= lngCurrentTime)) Then
                If (NextRunTime() <= lngCurrentTime) Then
                    m_lngLastRunTime = lngCurrentTime
                    m_objErrorHandler.NextRunTime = NextRunTime()
                    Return True
                End If
            End If

            If lngEndTime < lngCurrentTime Then
                m_lngLastRunTime = 0
                m_objErrorHandler.NextRunTime = lngStartTime
                Return False
            End If

        Catch ex As Exception

            m_objErrorHandler.LogError(532, ex.ToString)
            Throw New Exception("Error in CanStartProcessing" & ex.ToString)

        Finally
            objInifile = Nothing

        End Try

    End Function
    '------------------------------------------------------------------
    'ProcessFileImport
    '
    ' 
    '------------------------------------------------------------------
    Private Function ProcessFileImport(ByVal objIniFile As IniFile) As Boolean

        ' Turns each folder configured in the ini into a DirInfo, copies the shared settings and
        ' that folder's settings onto it, and calls StartProcess. Each folder runs in its own Try,
        ' so a failure is logged and the loop moves on to the next folder. Returns True after the
        ' loop, or the default False when the outer Catch runs.
        Dim ObjDirInfo As DirInfo
        Dim objExcludeFolder As MELBETIXExcludeFolder
        Dim colExcludeFolders As Collection
        Dim objFolder As MELBETIXFolder
        Dim colFolders As Collection
        Dim strLogText As String = String.Empty
        Dim strExcludedFolder As String
        Dim strExcludeFolders As String = String.Empty
        Dim strMapDrive As String = String.Empty

        Try

            ' Builds one uppercase, semicolon-terminated list of excluded folders, such as
            ' "C:\A;C:\B;", and every DirInfo receives it.
            If objIniFile.ExcludeFolderCount > 0 Then
                colExcludeFolders = objIniFile.ExcludeFolders
                For Each objExcludeFolder In colExcludeFolders
                    strExcludedFolder = objExcludeFolder.Folder.ToUpper
                    strExcludeFolders = strExcludeFolders & strExcludedFolder & ";"
                Next
            End If

            colFolders = objIniFile.Folders
            For Each objFolder In colFolders
                Try
                    ObjDirInfo = New DirInfo


                    ' A non-zero MapDrive length converts to True. The mapping user and password
                    ' are stored as base64 DPAPI values and decrypted just before use. strMapDrive
                    ' keeps the last drive mapped so that the outer Catch can unmap it.
                    If objFolder.MapDrive.Length Then
                        strMapDrive = objFolder.MapDrive
                        ObjDirInfo.MapDrive(objFolder.MapDrive, objFolder.MapPath, Decrypt_DPAPI(objFolder.MapUID), Decrypt_DPAPI(objFolder.MapPWD))

                    End If

                    ObjDirInfo.MELBETIXLookupURL = objIniFile.MELBETIXLookupURL
                    ObjDirInfo.DrawerID = objFolder.MELBETIXDrawerID
                    ObjDirInfo.CabinetID = objFolder.MELBETIXCabinetID
                    ObjDirInfo.Delimiter = objFolder.Delimiter
                    ObjDirInfo.DSN = objIniFile.DSN

                    ObjDirInfo.DBUserName = objIniFile.DBUsername
                    ObjDirInfo.DBPassword = objIniFile.DBPassword
                    ObjDirInfo.DBQuery = objIniFile.DBQuery
                    ObjDirInfo.DBClientNameField = objIniFile.DBClientNameField

                    ObjDirInfo.Directory = objFolder.Folder
                    ObjDirInfo.CheckSubDir = objFolder.CheckSubFolder

                    ObjDirInfo.DoneAction = objFolder.DoneAction
                    ' The move folder is copied only for the MOVE action. String.Compare is
                    ' case-sensitive here, so only the uppercase spelling matches.
                    If String.Compare(objFolder.DoneAction, "MOVE") = 0 Then
                        ObjDirInfo.DoneMoveFolder = objFolder.DoneMoveDir
                    End If

                    ObjDirInfo.ErrAction = objFolder.ErrorAction
                    If String.Compare(objFolder.ErrorAction, "MOVE") = 0 Then
                        ObjDirInfo.ErrMoveFolder = objFolder.ErrorMoveDir
                    End If

                    ObjDirInfo.UID = objIniFile.MELBETIXUserName
                    ObjDirInfo.PWD = objIniFile.MELBETIXPassword

                    ' Script names are resolved against the service's own folder, so a relative
                    ' name in the ini points to a file next to the executable.
                    ObjDirInfo.ScriptName = IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, objFolder.ScriptName)
                    ObjDirInfo.ScriptFunction = objFolder.ScriptFunction
                    ObjDirInfo.Zip = objFolder.Zip
                    If objFolder.Zip Then
                        ObjDirInfo.ZipDir = objFolder.ZipDir
                    End If
                    ObjDirInfo.ExcludedFolders = strExcludeFolders

                    ObjDirInfo.objIniFile = objIniFile

                    ' StartProcess runs while the drive is mapped, and the unmap follows only
                    ' after it returns.
                    ObjDirInfo.StartProcess()


                    If objFolder.MapDrive.Length Then
                        ObjDirInfo.UnMapDrive(objFolder.MapDrive)
                    End If
                Catch ex As Exception
                    ' Unmapping here as well keeps a failed folder from leaving its drive mapped.
                    ' Exception text containing "[Parsing Folder]", matched without regard to
                    ' case, is reported as a directory access problem, and any other exception
                    ' goes to LogError 534.
                    If objFolder.MapDrive.Length Then
                        ObjDirInfo.UnMapDrive(objFolder.MapDrive)
                    End If
                    ' some functionality here to handle bad network connections to folder
                    If InStr(ex.ToString, "[Parsing Folder]", CompareMethod.Text) > 0 Then
                        'bad network connection error (most cases, access denied error)
                        m_objErrorHandler.LogStatus("Communication Error - There was an error accessing the files in the specified network directory.", _
                            True, _
                            "Ensure network connectivity is operational.  See if the next scheduled interval successfully uploads the file. If not, restart the GoFileRoom Importer service to reattempt the upload; or ensure the network account running the service has sufficient privileges to the specified network directory.", "", ex.ToString)
                    Else
                        strLogText = String.Format("{0}", ex.ToString)
                        m_objErrorHandler.LogError(534, strLogText)
                    End If


                End Try
            Next
            Return True

        Catch ex As Exception
            ' strMapDrive holds the last drive mapped in the loop, so an error outside the
            ' per-folder Try still releases it.
            If Not strMapDrive = String.Empty Then
                ObjDirInfo.UnMapDrive(strMapDrive)
            End If
            strLogText = String.Format("Error in ProcessFileImport. {0}", ex.ToString)
            m_objLogger.LogStatus("(535) " & strLogText, True, "", "", "")

        Finally
            ObjDirInfo = Nothing
            colFolders = Nothing
            objFolder = Nothing
            colExcludeFolders = Nothing
            objExcludeFolder = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Decodes a base64 string, decrypts it with DPAPI through DataProtector's user store, and
    ''' reads the resulting bytes as ASCII. User-store data can only be decrypted under the Windows
    ''' account that protected it, so the service must run as that account. A bad base64 string or a
    ''' failed decryption is rethrown to the per-folder handler in ProcessFileImport.
    ''' </summary>
    Private Function Decrypt_DPAPI(ByVal EncryptedValue As String) As String

        Dim vDecryptedValue, vBytes As Byte()
        Dim vProtector As New DataProtector(DataProtector.Store.USE_USER_STORE)

        Try
            vBytes = Convert.FromBase64String(EncryptedValue)

            vDecryptedValue = vProtector.Decrypt(vBytes, Nothing)

            Decrypt_DPAPI = Encoding.ASCII.GetString(vDecryptedValue)

        Catch ex As Exception
            Throw
        End Try
    End Function

    '------------------------------------------------------------------
    'SendHTTPRequest - send string to HTTP
    '------------------------------------------------------------------
    Public Shared Function SendHTTPRequest(ByVal strURL As String) As String
        ' A Nothing body makes the main overload issue a GET, so the content type has no effect
        ' here.
        Dim byteEmpty() As Byte = Nothing

        Return SendHTTPRequest(strURL, byteEmpty, "text/xml", Nothing)
    End Function

    '------------------------------------------------------------------
    'SendHTTPRequest - Text data with default content type
    '------------------------------------------------------------------
    Public Shared Function SendHTTPRequest(ByVal strURL As String, ByRef objData As String, Optional ByVal colHeaders As System.Net.WebHeaderCollection = Nothing) As String
        ' Encodes the text as UTF-8 and sends it through the byte overload; an empty string gives
        ' zero bytes and therefore a GET rather than a POST.
        Dim objByteData() As Byte
        Dim objUTF8Encoding As System.Text.UTF8Encoding = New System.Text.UTF8Encoding

        objByteData = objUTF8Encoding.GetBytes(objData)
        Return SendHTTPRequest(strURL, objByteData, "text/xml", colHeaders)

    End Function

    '------------------------------------------------------------------
    'SendHTTPRequest - Binary data with default content type
    '------------------------------------------------------------------
    Public Shared Function SendHTTPRequest(ByVal strURL As String, _
                                           ByRef objData() As Byte, _
                                           Optional ByVal strContentType As String = "text/xml", _
                                           Optional ByVal colHeaders As System.Net.WebHeaderCollection = Nothing) As String
        ' Sends one request and returns the whole response body as text. The method starts as POST
        ' and falls back to GET when there is no body. A proxy is set only when a proxy user is
        ' known. Any failure is rethrown as a new exception whose message starts with "Error
        ' sending HTTP Request, " and carries only the original message text.
        Dim intBytesWritten As Integer
        Dim intBlockSize As Integer
        Dim intBytesLeft As Integer
        Dim objWebProxy As System.Net.WebProxy
        Dim objWebRequest As System.Net.HttpWebRequest
        Dim objResponse As System.Net.WebResponse
        Dim objStream As System.IO.Stream
        Dim objReader As System.IO.StreamReader
        Dim strResponse As String = ""  ' this variable must be declared outside the Try block for proper scoping
        Dim strUser() As String

        Try
            ' The protocol set below is process-wide and is reapplied on every call, so it also
            ' governs other connections in this process.
            LogToFile("SendHTTPRequest")
            'create the request 
            'TLS 1.2
            System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            ' The cast expects an http or https URL; a request of another kind fails the cast and
            ' ends in the Catch.
            objWebRequest = CType(System.Net.WebRequest.Create(strURL), System.Net.HttpWebRequest)

            'set the request method and proxy
            objWebRequest.Method = "POST"

            'Proxy requires credentials, or it will return 407 response
            objWebRequest.Credentials = System.Net.CredentialCache.DefaultCredentials

            ' With both address and port the proxy is built from host and port. With only an
            ' address, that string is passed as the proxy URI. With neither, an empty WebProxy is
            ' created and only the credentials are set on it.
            If m_strProxyUser <> "" Then
                If m_strProxyIPAddress <> "" And m_strProxyPort <> "" Then
                    LogToFile("IP And Port" + m_strProxyIPAddress + " " + m_strProxyPort)
                    objWebProxy = New System.Net.WebProxy(m_strProxyIPAddress, CInt(m_strProxyPort))
                ElseIf m_strProxyIPAddress <> "" Then
                    LogToFile("only IP " + m_strProxyIPAddress)
                    objWebProxy = New System.Net.WebProxy(m_strProxyIPAddress)
                Else
                    LogToFile("No proxy deatils ")
                    objWebProxy = New System.Net.WebProxy
                End If

                ' A user written as domain\name splits into two parts and is sent as that name
                ' within that domain, the form NTLM needs. A user without a backslash is sent as a
                ' plain user name and password.
                strUser = m_strProxyUser.Split("\"c)


                If strUser.Length > 1 Then
                    LogToFile("--------------- from ini credentials with NTLM")
                    objWebProxy.Credentials = New System.Net.NetworkCredential(strUser(1), m_strProxyPass, strUser(0))
                Else
                    LogToFile("--------------- from ini credentials with basic")
                    objWebProxy.Credentials = New System.Net.NetworkCredential(m_strProxyUser, m_strProxyPass)
                End If
                objWebRequest.Proxy = objWebProxy
            End If
            'may have an HTTP headers to apply
            'format in "header1: value1\nheader2: value2"
            If Not colHeaders Is Nothing Then
                ' Assigning Headers replaces the request's whole header collection rather than
                ' adding to it.
                objWebRequest.Headers = colHeaders
            End If

            LogToFile("GetRequest")
            'if we have binary data then write it
            If objData Is Nothing OrElse objData.Length = 0 Then
                ' With no body, no request stream is opened, so the method is switched to GET.
                objWebRequest.Method = "GET"
            Else
                objWebRequest.ContentType = strContentType
                ' ContentLength must be set before GetRequestStream, and exactly that many bytes
                ' must be written before the response is read.
                objWebRequest.ContentLength = objData.Length

                'Increased Read/Write Timeout Value for slower servers.
                objWebRequest.ReadWriteTimeout = 3600000

                'http chokes passing more than 1MB of data at a time
                'so we'll break the stream into chunks
                objStream = objWebRequest.GetRequestStream
                intBytesWritten = 0
                intBlockSize = 1048576
                ' Writes in 1 MiB blocks; a 2,500,000-byte body goes out as 1048576, 1048576 and
                ' 402848 bytes.
                For intBytesWritten = 0 To objData.Length - 1 Step intBlockSize
                    If objData.Length - intBytesWritten = 0 Then Exit For

                    'see what block size to write
                    If objData.Length - intBytesWritten < intBlockSize Then
                        intBytesLeft = objData.Length - intBytesWritten
                    Else
                        intBytesLeft = intBlockSize
                    End If

                    'write the data and flush it
                    objStream.Write(objData, intBytesWritten, intBytesLeft)
                    objStream.Flush()

                    'DoEvents to let the message pump process
                    Application.DoEvents()
                Next
                'close the request stream and make sure to null it
                objStream.Close()
                objStream = Nothing
            End If

            'Increased Timeout Value for slower servers.
            objWebRequest.Timeout = 3600000
            'get the response and stream
            'remember that GetResponse returns a clone so the only
            'way to access the stream is from the GetResponseStream
            objReader = New System.IO.StreamReader( _
                objWebRequest.GetResponse().GetResponseStream, True)

            'read the response into a string
            strResponse = objReader.ReadToEnd

            'always clean up after ourselves
            'if it's already closed - it won't hurt
            objReader.Close()

        Catch ex As Exception
            Dim strMessage As String = "Error sending HTTP Request, " & ex.Message
            Throw New Exception(strMessage)
        Finally
            ' After a failure the reader, and a request stream not fully written, are still
            ' open. Closing that stream throws, so the request is aborted instead.
            If Not objReader Is Nothing Then objReader.Close()
            If Not objStream Is Nothing Then objWebRequest.Abort()
            objWebRequest = Nothing
            objStream = Nothing
            objResponse = Nothing
            objReader = Nothing
        End Try

        'return the response - mission accomplished
        Return strResponse

    End Function


    ''' <summary>
    ''' Loads the proxy user, password, address and port from a COM component created by ProgID
    ''' through late binding, which requires Option Strict to be off. The lookup is skipped once
    ''' both user and password are non-blank, so the values stay cached in the shared fields for the
    ''' life of the process. Any failure is rethrown to the timer handler, which logs it and skips
    ''' the rest of that cycle.
    ''' </summary>
    Public Shared Sub InitProxy()

        Try

            ' While either value is blank, all four fields are reloaded on every call; once both
            ' are filled, later changes are not read again.
            If m_strProxyUser.Trim.Length = 0 OrElse m_strProxyPass.Trim.Length = 0 Then
                LogToFile("InitProxy")
                Dim objProxy As Object
                objProxy = CreateObject("IWMProxy.http")
                objProxy.ReadIniUser()
                m_strProxyUser = objProxy.ProxyUser
                m_strProxyPass = objProxy.ProxyPass
                m_strProxyIPAddress = objProxy.ProxyIPAddress
                m_strProxyPort = objProxy.ProxyPort
                objProxy = Nothing

            End If

        Catch ex As Exception
            Throw ex

        End Try


    End Sub

End Class
