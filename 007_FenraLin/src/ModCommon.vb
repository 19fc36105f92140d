' Shared helpers used across the add-in: URL and key building, internal-error reporting, code
' validation, date conversions and reading of keyword:<value> option strings. EfInternalError
' gathers build data from GetVersions, logs the error and can hand the report text to
' WebrequestCall on a background thread, which posts it to URL_CRASH_REPORT. Both read the shared
' UserProfile; when it is Nothing the error is only shown in a message box. The option helpers all
' rest on getCommentString, whose output SetCommentString and SetCommentBoolean are written to be
' read back by. The date helpers convert between Date values, yyyyMMdd text, dd-MON-yy server text
' and the current culture's short date.
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions
Imports System.Web
Imports Lantetix.IDP.Wrapper
Imports Lantetix.Excel.Common


Module ModCommon

    Public Const MaxNbReport As Integer = 50

    Public Const URL_CRASH_REPORT As String = "http://rep2.example/piwik/reportingObj/addin-crash-report.php?user="

    Public CategSeparatorFont As New Font("Calibri", 10, FontStyle.Bold)
    Public CategSeparatorColor As Color = Color.FromArgb(3, 151, 183)

    
    ''' <summary>
    ''' Logger for the whole module; every helper below logs through it instead of throwing to the
    ''' caller.
    ''' </summary>
    Private ReadOnly Log As log4net.ILog = log4Net.LogManager.GetLogger("ModCommon")

    '*************************************************
    '  Encode character for URL
    '   Out : - company (id) encoded
    '-------------------------------------------------
    Public Function EncodeURL(ByVal company As String, Optional ByVal EncodeCharEtCommercial As Boolean = True) As String
        EncodeURL = ""
        On Error GoTo L0

        Dim i As Integer
        For i = 1 To Len(company)
            If Mid(company, i, 1) = "'" Then
                EncodeURL = EncodeURL & "'"
            Else
                If Mid(company, i, 1) = "+" Then
                    EncodeURL = EncodeURL & "%2b"
                Else
                    If Mid(company, i, 1) = "#" Then
                        EncodeURL = EncodeURL & "%23"
                    Else
                        If EncodeCharEtCommercial And Mid(company, i, 1) = "&" Then
                            EncodeURL = EncodeURL & "%26"
                        Else
                            If Mid(company, i, 1) = " " Then
                                EncodeURL = EncodeURL & "%20"
                            Else
                                EncodeURL = EncodeURL & Mid(company, i, 1)
                            End If
                        End If
                    End If
                End If
            End If
        Next i

        Exit Function
L0:
        On Error GoTo 0
        EncodeURL = ""

    End Function


    ''' <summary>
    ''' Chooses "#" as the separator unless the file or sheet name already holds it, in which case
    ''' it falls back to "*". It returns Nothing after showing a message box only when both names
    ''' contain "*". A Nothing file returns "#" without reading Sheet.
    ''' </summary>
    Public Function setSeparator(ByVal file As String, ByVal Sheet As String) As String

        Dim sep As String = "#"

        If IsNothing(file) Then
            Return sep
        End If

        If (file.Contains(sep) Or Sheet.Contains(sep)) Then
            If Not file.Contains("*") Or Not Sheet.Contains("*") Then
                sep = "*"
            Else
                FormMain.InvoqueIfMessageBox("The name of your file or your sheet contains a forbidden character : '#'. Please rename it.", System.Windows.MessageBoxButton.OK, "https://helpcenter.example/excel-add-in/latest/", Nothing, False)
                Return Nothing
            End If
        End If

        Return sep
    End Function

    ''' <returns>a String built with element of "elements" and separators</returns>
    Public Function addElement(ByVal separator As String, Optional ByVal elements As List(Of String) = Nothing, Optional ByVal emptyStart As Boolean = False) As String

        Dim stringElements As String

        If emptyStart = False Then
            stringElements = separator
        End If

        If Not IsNothing(elements) Then
            For Each param As String In elements
                stringElements = stringElements & param & separator
            Next
        End If

        Return stringElements

    End Function

    ''' <summary>
    ''' Record the InternalError, log it and optionally send it to the crash report server
    ''' </summary>
    Public Sub EfInternalError(InternalNum As Integer, Optional ByRef ErrorMsg As String = "", Optional ByVal SendError As Boolean = False)
        Dim v As Dictionary(Of String, String) = GetVersions

        ' The version pairs are appended as "key=value" joined by "; ", so every report carries
        ' the same build data as GetVersions.
        Dim message = "Lantetix Excel Add-in - INTERNAL ERROR : " & InternalNum & vbCrLf &
            "                   " & ErrorMsg & vbCrLf &
            (" - " & String.Join("; ", v.Select(Function(kvp) String.Format("{0}={1}", kvp.Key, kvp.Value)).ToArray))

        ' Without a user profile the message is only displayed; nothing is logged or sent.
        If UserProfile Is Nothing Then
            FormMain.InvoqueIfMessageBox(message, CType(65536, System.Windows.MessageBoxButton), "https://helpcenter.example/excel-add-in/latest/", Nothing, False)
            Exit Sub
        End If
        message = DateTime.Now.ToString("ddMMMyy HH:mm:ss") & " : " & message & vbCrLf

        Log.Error(InternalNum & " - " & ErrorMsg)

        'multi thread launch
        If SendError Then
            Dim ServerLogThread As Threading.Thread
            ' The post runs on its own thread so the caller does not wait up to the five-second
            ' request timeout. IsBackground lets the process exit without waiting for it.
            ServerLogThread = New Threading.Thread(Sub() WebrequestCall(message))
            ServerLogThread.Name = "LogInternalError"
            ServerLogThread.IsBackground = True
            ServerLogThread.Start()
        End If

        Exit Sub
    End Sub

    ''' <summary>
    ''' Posts a crash report (its text as the body) to URL_CRASH_REPORT for the current user. A
    ''' failure is only logged, so reporting never stops the program.
    ''' </summary>
    Public Sub WebrequestCall(ByVal report As String)
        Try
            Dim userName As String = If(UserProfile Is Nothing, "", UserProfile.UserName)
            ' The user name is URL-encoded because it is appended to a query string; without a
            ' profile it is empty.
            Dim request As Net.WebRequest = Net.WebRequest.Create(URL_CRASH_REPORT & HttpUtility.UrlEncode(userName))
            request.Method = "POST"
            request.ContentType = "text/plain; charset=utf-8"
            request.Timeout = 5000
            request.Proxy = Business.Proxy.getWebProxy()
            Dim body As Byte() = Text.Encoding.UTF8.GetBytes(report)
            ' ContentLength must be set before GetRequestStream is opened, because the body length
            ' is sent up front.
            request.ContentLength = body.Length
            Using stream As Stream = request.GetRequestStream()
                stream.Write(body, 0, body.Length)
            End Using
            ' Reading and closing the response completes the request and releases the connection;
            ' the reply itself is not inspected.
            request.GetResponse().Close()
        Catch ex As Exception
            Log.Warn("WebrequestCall", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The first five keys are always added, with an empty string for any version that could not be
    ''' read. "dllVersion" and "updateVersion" are added only when fromFormAbout is True. Keys stay
    ''' distinct, so the Add calls cannot collide.
    ''' </summary>
    Public Function GetVersions(Optional fromFormAbout As Boolean = False) As Dictionary(Of String, String)
        Dim versionExcelEngine = My.Application.Info.Version.ToString()
        Dim versionPackage = ModSettings.getPackageVersion()

        Dim ifProtocolVersion As String = String.Empty
        Dim functionModuleVersion As String = String.Empty
        Dim installationMonitorVersion As String = String.Empty
        Dim dllVersion As String = String.Empty
        Dim updateVerision As String = String.Empty

        Dim versions As New Dictionary(Of String, String)
        versions.Add("FenraLin", versionExcelEngine)
        versions.Add("packageVersion", versionPackage)

        ' Both executables are read inside one Try, so if the first lookup fails the second is
        ' skipped and both stay empty.
        Try
            ifProtocolVersion = AssemblyName.GetAssemblyName(Path.Combine(Application.StartupPath, "Lantetix.Excel.URL.Protocol.exe")).Version.ToString()
            installationMonitorVersion = AssemblyName.GetAssemblyName(Path.Combine(Application.StartupPath, "InstallationMonitor.exe")).Version.ToString()
        Catch ex As Exception
            Log.Error(ex)
        End Try

        versions.Add("ifProtocol", ifProtocolVersion)
        versions.Add("installationMonitor", installationMonitorVersion)

        Try
            Dim functionModulePath = Lantetix.Excel.Common.Business.AppFolder.getFolder(Lantetix.Excel.Common.Business.AppFolder.folderTags.APP_LOCALAPPDATA)
            ' "Unknown" means the folder or the DLL was not found; an empty value means the lookup
            ' threw.
            If Utils.StringExtension.IsEmpty(functionModulePath) Then
                functionModuleVersion = "Unknown"
            Else

                functionModulePath = Path.Combine(functionModulePath, "Lantetix.Excel.Functions.dll")
                If File.Exists(functionModulePath) Then
                    functionModuleVersion = AssemblyName.GetAssemblyName(functionModulePath).Version.ToString()
                Else
                    functionModuleVersion = "Unknown"
                End If
            End If
        Catch ex As Exception
            Log.Error(ex)
        End Try

        versions.Add("functionModule", functionModuleVersion)

        If fromFormAbout Then
            Try
                dllVersion = AssemblyName.GetAssemblyName(Path.Combine(Application.StartupPath, "Lantetix.Excel.Common.dll")).Version.ToString()
            Catch ex As Exception
                Log.Error(ex)
            End Try

            versions.Add("dllVersion", dllVersion)

            ' Only in the APP_FOLDER_INNO mode is the latest version looked up, and when none
            ' comes back the installed package version is shown instead. In other modes the key
            ' holds "".
            If Lantetix.Excel.Common.Business.AppFolder.ContextExeMode = Lantetix.Excel.Common.Business.AppFolder.ExeMode.APP_FOLDER_INNO Then
                Try
                    updateVerision = ModSettings.getLatestVersion()
                Catch ex As Exception
                    Log.Error(ex)
                End Try
                If Utils.StringExtension.IsEmpty(updateVerision) Then
                    updateVerision = versionPackage
                End If

                versions.Add("updateVersion", updateVerision)
            Else
                versions.Add("updateVersion", "")
            End If

        End If

        Return versions

    End Function

    ''' <summary>A version's text as a Version, so that "1.10.0" comes after "1.9.0"; empty or unreadable text is 0.0.</summary>
    Public Function AsVersion(ByVal text As String) As Version
        Dim parsed As Version = Nothing
        Return If(Version.TryParse(text, parsed), parsed, New Version())
    End Function

    ''' <summary>
    ''' A code of 2 to 5 digits is first normalised by left-padding with zeros to five digits and
    ''' appending "EE", so "123" becomes "00123EE". A short code with any non-digit returns False at
    ''' once. The text must then be 7 characters: a letter or digit, four digits, a letter, then a
    ''' letter or digit. On success the ByRef Code is replaced by the trimmed, upper-cased form,
    ''' e.g. " a1234b5" becomes "A1234B5"; on failure Code is left untouched.
    ''' </summary>
    Public Function EfIsValidEfCode(ByRef Code As String) As Boolean
        Dim Chaine As String = Code.Trim()
        Dim [Long] As Integer = Chaine.Length
        Dim k As Integer
        If [Long] > 1 And [Long] <= 5 Then
            For k = 1 To [Long]
                If InStr("0123456789", Mid(Chaine, k, 1)) = 0 Then
                    Return False
                End If
            Next

            For k = 1 To 5 - [Long]
                Chaine = "0" & Chaine
            Next
            Chaine = Chaine & "EE"
        End If

        [Long] = Chaine.Length
        If [Long] <> 7 Then Return False

        Chaine = Chaine.ToUpper()
        If InStr("0123456789", Mid(Chaine, 1, 1)) = 0 And InStr("ABCDEFGHIJKLMNOPQRSTUVWXYZ", Mid(Chaine, 1, 1)) = 0 Then Return False

        For k = 2 To 5
            If InStr("0123456789", Mid(Chaine, k, 1)) = 0 Then Return False
        Next

        If InStr("ABCDEFGHIJKLMNOPQRSTUVWXYZ", Mid(Chaine, 6, 1)) = 0 Then Return False

        If InStr("ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789", Mid(Chaine, 7, 1)) = 0 Then Return False

        Code = Chaine
        Return True

    End Function

    ''' <summary>
    ''' Dates and Int32 values above 10000000 are first turned into yyyyMMdd text; anything whose
    ''' length is not 8 returns "". The result is day-month-year with the month taken from
    ''' ListMonth, so 20161026 gives "26-" &amp; ListMonth(10) &amp; "-2016". A month outside 1 to
    ''' 12 gives "#NA".
    ''' </summary>
    Public Function ConvertIsoDateToDmy(v As Object) As String
        Dim RetVal As String = ""
        If TypeOf v Is Date Then        ' Could be !
            v = Format(v, "yyyyMMdd")
        Else
            If TypeOf v Is Int32 Then
                If (v > 10000000) Then
                    v = v.ToString()
                End If
            End If
        End If

        If Len(v) <> 8 Then Return RetVal

        RetVal = Mid(v, 7, 2) & "-"

        Dim m As Integer = CInt(Mid(v, 5, 2))
        If m > 0 And m < 13 Then
            RetVal = RetVal & ListMonth(m) & "-" & Mid(v, 1, 4)
        Else
            RetVal = "#NA"
        End If

        Return RetVal
    End Function

    ''' <summary>
    ''' CDate parses using the current culture, and rebuilding the value with DateSerial drops any
    ''' time of day. Unparseable text is logged and returns DateTime.MinValue.
    ''' </summary>
    Public Function LocalDateConv(ByVal inText As String) As DateTime
        Try
            Dim ext = CDate(inText)
            Dim yy = Year(ext)
            Dim mm = Month(ext)
            Dim dd = DateAndTime.Day(ext)

            Return DateSerial(yy, mm, dd)
        Catch ex As Exception
            Log.Error("LocalDateConv", ex)
        End Try
        Return DateTime.MinValue
    End Function

    ' Input a local Date (date is written in local mm or dd format)
    ' return a value in generic excel format  (this is the value contained in the Excel cell)
    Public Function LocalDate2String(ByVal d As Object) As String
        If Not TypeOf d Is Date Then Return ""

        ' The current culture's short date pattern is used, so the same date gives different text
        ' on differently configured machines.
        Dim pattern As String = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern

        Try
            Return Format(d, pattern)
        Catch ex As Exception
            Log.Error("LocalDate2String", ex)
            Return ""
        End Try
    End Function


    Public Function FromDate2ISO(d As Object) As String
        If Not TypeOf (d) Is Date Then Return ""
        Return Format(d, "yyyyMMdd")
    End Function

    ''' <summary>
    ''' Convert a string in format yyyyMMdd to a date. Based on Invariant Format.
    ''' </summary>
    ''' <param name="dateString">Date as String. Example: 20161026</param>
    ''' <returns>Returns a Date with format yyyyMMdd</returns>
    Public Function ConvertIsoStringToDate(dateString As String) As Date
        Return ConvertFormatStringToDate(dateString, "yyyyMMdd")
    End Function

    ''' <summary>
    ''' Convert a String with an specific format into Date
    ''' </summary>
    Public Function ConvertFormatStringToDate(dateString As String, format As String) As Date
        Dim validatedDate As Date
        Dim provider As CultureInfo = CultureInfo.InvariantCulture
        Try
            validatedDate = Date.ParseExact(dateString, format, provider)
        Catch ex As FormatException
            Log.Error("Error trying to convert string to date", ex)
        End Try
        Return validatedDate

    End Function

    Public Function FromServeDateToDate(v As Object) As DateTime
        Dim dt = DateTime.MinValue

        'CONVERSION DU XML PAR LE CLIENT SOAP
        If TypeName(v) = "Date" Then Return CType(v, DateTime)
        If TypeName(v) = "Double" Then Return DateTime.FromOADate(CDbl(v))

        ' Errors while reading the date part go to L1 and yield DateTime.MinValue.
        On Error GoTo L1
        Dim m As Integer = 0
        ' Text is read by fixed positions as dd-MON-yy, with the month matched upper-cased against
        ' ListMonth.
        v = Trim(v)
        If Len(v) < 9 Then Return dt
        If Mid(v, 3, 1) <> "-" Then Return dt
        If Mid(v, 7, 1) <> "-" Then Return dt
        Dim i As Integer
        For i = 1 To 12
            If ListMonth(i) = UCase(Mid(v, 4, 3)) Then
                m = i
                Exit For
            End If
        Next i
        If m = 0 Then Return dt
        Dim y = CInt(Mid(v, 8, 2))
        ' Two-digit years below 70 are taken as 20xx and the rest as 19xx, so "12" is 2012 and
        ' "85" is 1985.
        If y < 70 Then y = 2000 + y Else y = 1900 + y
        dt = DateSerial(y, m, CInt(Mid(v, 1, 2)))
        If Len(v) = 9 Then Return dt

        'Pour pouvoir récupérer les données à partir d'une réplication et Récupérer les données avales (Fournisseur de données 
        'de Lantetix Finance) la date fourni peut être sous le format 29-MAY-12 21:00:00 donc si on a que 9 caractères
        'on regarde si l'on a un subtring sinon on retourne la date sans le substring. On essaie donc de récupérer le subtring
        'et donc l'heure
        On Error GoTo L0
        Dim h As Integer
        Dim mi As Integer
        Dim s As Integer
        If Mid(v, 10, 1) <> " " Then Return dt
        If Mid(v, 13, 1) <> ":" Then Return dt
        If Mid(v, 16, 1) <> ":" Then Return dt
        h = CInt(Mid(v, 11, 2))
        mi = CInt(Mid(v, 14, 2))
        s = CInt(Mid(v, 17, 2))
        Return DateAdd(DateInterval.Second, h * 3600 + mi * 60 + s, dt)
L0:
        Return dt

L1:
        dt = DateTime.MinValue
        On Error GoTo 0

        Return dt
    End Function

    ''' <summary>
    ''' Text "hh:mm:ss" becomes a DateTime on 1 January 1900 carrying that time of day. Missing
    ''' parts or out-of-range values are logged and return the string "#NA Field Err". Callers
    ''' therefore receive either a DateTime or that string.
    ''' </summary>
    Public Function FromServeTimeToTime(v As Object)
        Dim ret As Object
        Try
            Dim hours As Integer = CInt(Split(v.ToString(), ":")(0))
            Dim minutes As Integer = CInt(Split(v.ToString(), ":")(1))
            Dim seconds As Integer = CInt(Split(v.ToString(), ":")(2))
            Dim bidon As DateTime = New DateTime(1900, 1, 1, hours, minutes, seconds)
            ret = bidon
        Catch ex As Exception
            Log.Error("FromServeTimeToTime", ex)
            Return "#NA Field Err"
        End Try

        Return ret
    End Function

    Public Function getCommentString(OptionString As String, ByRef myKeyword As String, Optional SetToUpper As Boolean = True) As String
        ' myKeyword is inserted into the pattern as regex text, so any metacharacters in it take
        ' effect. The keyword must not follow a letter, digit or underscore, so "MySort:<x>" does
        ' not match the keyword "Sort". The colon is optional, matching ignores case, and the value
        ' stops at the first ">".
        Dim rxSplit As New Regex("(?<=[ \t]*(?<!\w)" & myKeyword & "[ \t]*[\:]?[ \t]*\<).*?(?=\>)", RegexOptions.IgnoreCase)
        Dim insideMatches As MatchCollection = rxSplit.Matches(OptionString)

        Dim singleMatch As Match = Nothing

        Try
            If insideMatches.Count = 0 Then
                Return String.Empty
            End If
            ' When the keyword appears more than once, the last occurrence wins. For example
            ' "Sort:<a> Sort:<desc>" yields "DESC" by default.
            singleMatch = insideMatches.Item(insideMatches.Count - 1)
        Catch ex As Exception
            Log.Warn("getCommentString", ex)
            Return String.Empty
        End Try

        If SetToUpper Then
            Return singleMatch.Value.Trim().ToUpper()
        Else
            Return singleMatch.Value.Trim()
        End If
    End Function

    Public Function SetCommentString(ByVal key As String, ByVal value As String) As String
        Dim myString As String
        ' Produces one "key:<value>" line that getCommentString can read back. A value containing
        ' ">" is read back only up to that character.
        myString = key & ":" & "<" & value & ">" & vbCrLf
        Return myString
    End Function

    ''' <summary>
    ''' The value is upper-cased by getCommentString, so "Yes", "yes" and "YES" all return True. Any
    ''' other text, including "No", returns DefaultValue.
    ''' </summary>
    Public Function GetCommentBoolean(OptionString As String, ByRef myKeyword As String, DelaultValue As Boolean) As Boolean

        Dim myString As String = getCommentString(OptionString, myKeyword)

        'The comment not contains myKeyword 
        If myString = "YES" Then
            Return True
        Else
            Return DelaultValue
        End If

    End Function

    ''' <summary>
    ''' Setting a boolean value in the option string, yes if "value" = true, no otherwise
    ''' </summary>
    Public Function SetCommentBoolean(ByVal value As Boolean) As String
        ' "Yes" and "No" are the values written for GetCommentBoolean to read; only "Yes" reads
        ' back as True.
        If value Then
            Return "Yes"
        Else
            Return "No"
        End If
    End Function

    ''' <summary>
    ''' myInt is changed only when the keyword is present and its value passes EfIsNumeric. A CInt
    ''' failure, such as an overflow, is logged at debug level and leaves myInt unchanged, so
    ''' callers preset it to their default.
    ''' </summary>
    Public Sub getCommentInterger(ByRef OptionString As String, ByRef myKeyword As String, ByRef myInt As Integer)
        Dim myString As String
        myString = getCommentString(OptionString, myKeyword)
        Try
            If EfIsNumeric(myString) Then
                myInt = CInt(myString)
            End If
        Catch ex As Exception
            Log.Debug("getCommentInterger", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Convert date in format yyyymmdd to date format
    ''' </summary>
    Public Function FromIso2Date(s As String) As Date
        ' Positions 1-4, 5-6 and 7-8 are read as year, month and day, so "20161026" gives 26
        ' October 2016. DateSerial carries out-of-range months and days into the next month or
        ' year rather than failing. Text that cannot be read as numbers returns DateTime.MinValue.
        Try
            Dim yyyy As Integer = CInt(Mid(s, 1, 4))
            Dim mm As Integer = CInt(Mid(s, 5, 2))
            Dim dd As Integer = CInt(Mid(s, 7, 2))

            Dim d As Date = DateSerial(yyyy, mm, dd)
            Return d
        Catch ex As Exception
            Log.Warn("FromIso2Date", ex)
            Return DateTime.MinValue
        End Try

    End Function

    ''' <summary>
    ''' Returns the type name of a column
    ''' </summary>
    ''' <param name="column"> 0 = "string", 1 = "int", 2 = "date", anything else will just return empty string</param>
    ''' <returns></returns>
    Public Function getTypeFromColumn(column As Object) As String
        Dim myType As String = ""
        ' Select Case on an Object compares with late-bound equality, so numeric values other than
        ' Integer that equal 0, 1 or 2 also match.
        Select Case column
            Case 0
                myType = "string"
            Case 1
                myType = "int"
            Case 2
                myType = "date"
        End Select

        Return myType
    End Function

End Module
