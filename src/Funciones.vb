' Shared helper class for a WinForms application that writes log rows and reads backup and message
' data with SQL built by concatenation, opens the application's modal lookup, help, note and tool
' dialogs and returns what the user picked, and offers text, date, hashing, encoding and network
' utilities. Most members are independent static calls. The SQL writers share sqlEscape, which
' inserts a second copy of a search string before each occurrence in user text before that text is
' concatenated. SplitDate and StringLimit take their mode from the two enums at the end of the
' class. Dialog helpers follow one pattern: build the form, set its properties, call ShowDialog,
' read a result property, then Dispose. Errors are mostly caught locally and either shown in a
' message box, wrapped in a new exception that carries only the message, or turned into a default
' return value.
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.DXErrorProvider
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraGrid.Columns
Imports [GLOBAL]
Imports LORVAVEX.EVRERA.BusinessLayer
Imports LORVAVEX.EVRERA.Classes
Imports LORVAVEX.EVRERA.DataAccess
Imports LORVAVEX.EVRERA.Forms

''' <summary>
''' All members, including the Declare and the Const, are Shared, so they are called through the
''' class name.
''' </summary>
Public NotInheritable Class Funciones
    ''' <summary>
    ''' Win32 SendMessage imported from user32. The three parameters after the window handle are
    ''' declared as 32-bit Integers, which is enough for messages such as WM_SETREDRAW whose
    ''' parameters are simple flags.
    ''' </summary>
    Public Declare Function SendMessage Lib "user32.DLL" (ByVal hWnd As IntPtr, wMsg As Integer, wParam As Integer, lParam As Integer) As Integer
    ''' <summary>
    ''' &amp;HB is the Win32 WM_SETREDRAW message: sent with wParam 0 the window stops repainting,
    ''' and with wParam 1 it resumes.
    ''' </summary>
    Public Const WM_SetRedraw As Integer = &HB

''' <summary>
''' Trims the path and checks whether its last character equals the suffix string compared below.
''' When it differs, the suffix is appended once; otherwise the trimmed path is returned unchanged.
''' </summary>
Public Shared Function mod_path_(ByVal path As String) As String
   path = Trim(path)

   If Right(path, 1) <> p.a(-863830528) Then
      mod_path_ = Trim(path) & p.a(-863830528)
   Else
      mod_path_ = Trim(path)
   End If
End Function

    Public Shared Function GetTempPath() As String
        ' The folder name is built by the format string from the system temp path and
        ' CONFIG.ProjectCode.
        Dim tmpPath = String.Format(p.a(-863888588), IO.Path.GetTempPath, CONFIG.ProjectCode)
        ' The folder is created on first use, so callers can write files into the returned path
        ' straight away.
        If Not IO.Directory.Exists(tmpPath) Then
            IO.Directory.CreateDirectory(tmpPath)
        End If

        Return tmpPath
    End Function
    ''' <summary>
    ''' The single-argument form always takes the AES256 branch of the two-argument overload.
    ''' </summary>
    Public Shared Function Codifica_(ByVal txt As String) As String
      Return Codifica_(txt, False)
   End Function

   ''' <summary>
   ''' Encodes text with CLS_Encryption.AES256_Encrypt, or, when use_old_method is True, with a
   ''' reversible character shift. Decodifica_ undoes the shift for any input that is not valid
   ''' Base64.
   ''' </summary>
   Public Shared Function Codifica_(ByVal txt As String, use_old_method As Boolean) As String
      If use_old_method Then
         Dim i As Integer
         Dim tmpTxt() As Char = String.Empty
         Dim pCode As Integer = 121 'Codigo inicial
         If txt.Length > 0 Then
            tmpTxt = txt.ToCharArray
            ' The string is reversed before shifting. Decodifica_ shifts back first and reverses
            ' last, so the two steps must stay in mirror order.
            Array.Reverse(tmpTxt) ' invierte la cadena
            For i = 0 To tmpTxt.Length - 1 Step 1
               ' Each character is shifted by a growing offset: 121 for the first character after
               ' reversal, 122 for the second, and so on. Example: ab reverses to ba, then b (98)
               ' becomes 219 and a (97) also becomes 219, so equal output characters do not imply
               ' equal input characters.
               tmpTxt(i) = Chr(Asc(tmpTxt(i)) + pCode)
               pCode += 1
            Next
         End If
         Return New String(tmpTxt)
      Else
         Return CLS_Encryption.AES256_Encrypt(txt)
      End If
   End Function

    ''' <summary>
    ''' Chooses the decoder by the shape of the input. Anything that parses as Base64 goes to
    ''' AES256_Decrypt, and everything else is treated as old-method output, so a legacy string that
    ''' happens to be valid Base64 is sent down the AES path.
    ''' </summary>
    Public Shared Function Decodifica_(ByVal txt As String) As String
        If IsBase64String(txt) Then
            Return CLS_Encryption.AES256_Decrypt(txt)
        Else
            Dim i As Integer
            Dim tmpTxt() As Char = Nothing
            Dim pCode As Integer = 121 'Codigo inicial
            If txt.Length > 0 Then
                tmpTxt = txt.ToCharArray
                For i = 0 To tmpTxt.Length - 1 Step 1
                    ' Subtracts the same rising offsets (121, 122, ...) that Codifica_ added, in
                    ' the same left-to-right order, before the original order is restored by the
                    ' reversal below.
                    tmpTxt(i) = Chr(Asc(tmpTxt(i)) - pCode)
                    pCode += 1
                Next
                Array.Reverse(tmpTxt) ' invierte la cadena
            End If
            Return New String(tmpTxt)
        End If

    End Function

    ''' <summary>
    ''' Writes one log row for the user through SqlHelper on CONFIG.CONN_STRING_SIST and returns the
    ''' ExecuteNonQuery result. With no user, nothing is written and the function falls through to
    ''' its default of 0. A database failure returns False, which becomes 0 as an Integer.
    ''' </summary>
    Public Shared Function push_bitacora_(mUser As CLS_USUARIO, Mensaje As String, Tipo As Integer) As Integer
        Try
            If mUser IsNot Nothing Then
                If Mensaje Is Nothing Then Mensaje = String.Empty

                ' Fixed pieces of query text are joined with the user ID, the current short time,
                ' the type number, the escaped message and the machine name. Only the message goes
                ' through sqlEscape; the other values come from numbers or the system.
                Dim strQuery As String = p.a(-863890232) & mUser.ID.ToString & p.a(-863842054) & Date.Now.ToShortTimeString _
                      & p.a(-863848501) & Tipo.ToString & p.a(-863890267) & sqlEscape(Mensaje) & p.a(-863842081) _
                      & SystemInformation.ComputerName & p.a(-863854560)

                Try
                    ' The inner Try keeps database errors away from the message box below; they
                    ' become a 0 return instead.
                    Return SqlHelper.ExecuteNonQuery(strQuery, CONFIG.CONN_STRING_SIST)
                Catch
                    Return False
                End Try
            End If
        Catch ex As Exception
            ' Reached only for errors outside the inner Try, such as failures while building the
            ' query; the function then returns 0.
            MessageBox.Show(p.a(-863890246) & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Logs an exception for the user with the same query layout as push_bitacora_, adding the
    ''' date, the failing method name, the tail of the stack trace and the message. Any failure,
    ''' including a Nothing user or an exception with no stack trace, is shown in a message box and
    ''' the function returns 0.
    ''' </summary>
    Public Shared Function push_error_(ByVal mUser As CLS_USUARIO, ByVal eEx As Exception) As Integer
        Try
            ' Keeps only the text from the last occurrence of the separator string onward, so only
            ' the innermost part of the stack trace is stored. If the separator is absent,
            ' LastIndexOf gives -1, Substring throws, and the Catch reports it.
            Dim stackTrace As String = eEx.StackTrace.Substring(eEx.StackTrace.LastIndexOf(p.a(-863837948))).Trim
            ' The method name, stack text and message are each escaped because they can contain
            ' arbitrary text.
            Dim strQuery As String = p.a(-863890232) & mUser.ID.ToString & p.a(-863842054) & Date.Now.ToShortTimeString _
                 & p.a(-863842081) & Format(Date.Now, p.a(-863833883)) & p.a(-863890343) & sqlEscape(eEx.TargetSite.Name) _
                 & p.a(-863890329) & sqlEscape(stackTrace) & p.a(-863865634) & sqlEscape(eEx.Message) _
                 & p.a(-863842081) & SystemInformation.ComputerName & p.a(-863854560)
            ' Returns the ExecuteNonQuery result on success.
            Return SqlHelper.ExecuteNonQuery(strQuery, CONFIG.CONN_STRING_SIST)
        Catch ex As Exception
            MessageBox.Show(p.a(-863890322) & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reads the backup log with a fixed query on the system connection. When the query fails, it
    ''' shows the error and returns Nothing.
    ''' </summary>
    Public Shared Function getRespaldosBitacoraInfo_() As DataTable
        Try
            Dim strQuery As String = p.a(-863890430)

            getRespaldosBitacoraInfo_ = SqlHelper.ExecuteDatatable(strQuery, CONFIG.CONN_STRING_SIST)
        Catch ex As Exception
            getRespaldosBitacoraInfo_ = Nothing
            MessageBox.Show(p.a(-863890375) & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as getRespaldosBitacoraInfo_ with a different fixed query, so callers must
    ''' handle a Nothing result.
    ''' </summary>
    Public Shared Function getLastBackupBitacoraInfo_() As DataTable
        Try
            Dim strQuery As String = p.a(-863889957)
            getLastBackupBitacoraInfo_ = SqlHelper.ExecuteDatatable(strQuery, CONFIG.CONN_STRING_SIST)
        Catch ex As Exception
            getLastBackupBitacoraInfo_ = Nothing
            MessageBox.Show(p.a(-863890004) & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Cut a string into the specified length. In any case, dots (...) or a conventional string can be appended at the end if the resulting string is longer than a specified length. The cut-end string can be customized.
    ''' </summary>
    ''' <param name="String_">Input string</param>
    ''' <param name="MaxLength_">Maximum length to cut the string to</param>
    ''' <param name="ExtraString_">A string to be appended if the resulting string is longer than the specified length. This parameter can be Null/Nothing</param>
    ''' <returns>Input string cut-till the specified Length, without any String_ or with the String_ appended if the original length of the string was greater than specified Length. If specified Length is less than 1, an empty string is returned</returns>
    Public Shared Function StringLimit(String_ As String, MaxLength_ As Integer, ExtraString_ As String) As String
        ' Delegates with CutAtEnd, so the marker overwrites the last characters of the kept text.
        Return StringLimit(String_, MaxLength_, ExtraString_, eStringLimitMethod.CutAtEnd)
    End Function

    ''' <summary>
    ''' Cut a string into the specified length. In any case, dots (...) or a conventional string can be appended at the end if the resulting string is longer than a specified length. This function allows several cut methods
    ''' </summary>
    ''' <param name="String_">Input string</param>
    ''' <param name="MaxLength_">Maximum length to cut the string to</param>
    ''' <param name="ExtraString_">A string to be appended if the resulting string is longer than the specified length. This parameter can be Null/Nothing</param>
    ''' <param name="Method">The method (point) where the string is to be cut</param>
    ''' <returns>Input string cut-till the specified Length, without any String_ or with the String_ appended if the original length of the string was greater than specified Length. If specified Length is less than 1, an empty string is returned</returns>
    Public Shared Function StringLimit(String_ As String, MaxLength_ As Integer, ExtraString_ As String, Method As eStringLimitMethod) As String
        Dim t As String
        Try
            ' The order of the guards matters: Nothing returns Nothing, an empty string comes back
            ' as is, and only after that does a non-positive limit yield empty text.
            If String_ Is Nothing Then Return Nothing
            If String_.Length <= 0 Then Return String_
            If MaxLength_ <= 0 Then Return String.Empty

            t = String_.Substring(0, Math.Min(String_.Length, MaxLength_))
            Select Case Method
                Case eStringLimitMethod.CutAtStart
                    ' CutAtStart keeps the last MaxLength_ characters. Example: Hello World with
                    ' limit 8 and marker ... keeps lo World, then the marker overwrites its first
                    ' three characters, giving ...World.
                    t = String_.Substring(String_.Length - Math.Min(String_.Length, MaxLength_), Math.Min(String_.Length, MaxLength_))
                    ' The marker is added only when something was actually cut. It is trimmed to
                    ' MaxLength_ first, so the result never exceeds the limit.
                    If ExtraString_ IsNot Nothing AndAlso t.Length < String_.Length Then
                        Dim ees As String = ExtraString_.Substring(0, Math.Min(ExtraString_.Length, MaxLength_))
                        t = ees & t.Substring(ees.Length, t.Length - ees.Length)
                    End If
                Case eStringLimitMethod.CutInHalf
                    ' CutInHalf keeps the first ceil(n/2) and the last n - ceil(n/2) characters,
                    ' where n is the kept length. Example: Hello World with limit 8 keeps Hell and
                    ' orld, giving Hellorld.
                    Dim size1 As Integer = Math.Ceiling(Math.Min(String_.Length, MaxLength_) / 2)
                    Dim size2 As Integer = Math.Min(String_.Length, MaxLength_) - size1
                    t = String_.Substring(0, size1) & String_.Substring(String_.Length - size2, size2)
                    If ExtraString_ IsNot Nothing AndAlso t.Length < String_.Length Then
                        Dim ees As String = ExtraString_.Substring(0, Math.Min(ExtraString_.Length, MaxLength_))
                        Dim p As Integer
                        ' The marker is inserted at ceil((n - marker length)/2), then the same
                        ' number of characters after it is removed, so the length stays n.
                        ' Example: Hellorld with ... inserts at 3 to get Hel...lorld, then removes
                        ' lor, giving Hel...ld.
                        p = Math.Ceiling((t.Length - ees.Length) / 2)
                        t = t.Insert(p, ees)
                        t = t.Remove(p + ees.Length, ees.Length)
                    End If
                Case Else
                    ' This default branch also handles any enum value other than the two cases
                    ' above.
                    t = String_.Substring(0, Math.Min(String_.Length, MaxLength_))
                    If ExtraString_ IsNot Nothing AndAlso t.Length < String_.Length Then
                        Dim ees As String = ExtraString_.Substring(0, Math.Min(ExtraString_.Length, MaxLength_))
                        ' The marker replaces the tail rather than being appended. Example: Hello
                        ' World with limit 8 and marker ... cuts to Hello Wo, then gives Hello...,
                        ' still 8 characters.
                        t = t.Substring(0, t.Length - ees.Length) & ees
                    End If
            End Select

            Return t
        Catch ex As Exception
            ' Only the message text of the original error is carried into the new exception.
            Throw New Exception(String.Format(p.a(-863890105), ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Removes special characters and accents from a string
    ''' </summary>
    ''' <param name="Str">Input string</param>
    ''' <returns>Filtered string</returns>
    Public Shared Function RemoveSpecialCharacters(Str As String) As String
        ' Null, empty and whitespace-only input return an empty string.
        Dim t As String = String.Empty

        Try
            If Not IsDBNull(Str) AndAlso Not String.IsNullOrWhiteSpace(Str) Then
                ' The text is turned into bytes with the named encoding and those bytes are read
                ' back as UTF-8. The result is then filtered by the regular expression below,
                ' whose matches are deleted.
                Dim tb = Encoding.GetEncoding(p.a(-863890084)).GetBytes(Str)
                Dim utfString As String = Encoding.UTF8.GetString(tb)
                Dim r = New Regex(p.a(-863890065))
                t = r.Replace(utfString, String.Empty)
            End If
        Catch ex As Exception
            Throw New Exception(String.Format(p.a(-863890173), ex.Message))
        End Try

        Return t
    End Function

    ''' <summary>
    ''' Splits a date range into segments of the same size, based on the implicit max split (number of units within the range)
    ''' </summary>
    ''' <param name="StartDate">Low limit of the range to evaluate</param>
    ''' <param name="EndDate">High limit of the range to evaluate</param>
    ''' <param name="Segments">Number of segments in which the time range is to be split</param>
    ''' <param name="SplitMode">Specifies the way in which the time range is to be split</param>
    ''' <returns>Data table with two string columns: the start and the end of each segment</returns>
    Public Shared Function SplitDate(StartDate As Date, EndDate As Date, Segments As Integer, SplitMode As eSplitDateMode) As DataTable
        ' Works in three stages. It normalizes the boundaries, counts how many units of each size
        ' the range spans, then picks a unit and step size and emits one row per segment with FROM
        ' and THRU values in string columns.
        Try
            Dim s As Integer
            Dim m As eSplitDateMode
            Dim segs As Integer
            ' Rebuilding the dates drops milliseconds, so all later arithmetic works in whole
            ' seconds.
            Dim FDate As Date = New Date(StartDate.Year, StartDate.Month, StartDate.Day, StartDate.Hour, StartDate.Minute, StartDate.Second), TDate As Date = New Date(EndDate.Year, EndDate.Month, EndDate.Day, EndDate.Hour, EndDate.Minute, EndDate.Second)
            Dim lNoEndTime As Boolean, lEndWithTime As Boolean, lSameDay As Boolean, lEndAdjusted As Boolean
            ' A time of day counts only when it is past 00:00:01, so a boundary at exactly one
            ' second after midnight is treated like midnight.
            If FDate.TimeOfDay.TotalSeconds > 1 OrElse TDate.TimeOfDay.TotalSeconds > 1 Then
                lEndWithTime = True
            End If
            If Not lEndWithTime Then
                FDate = FDate.Date
                TDate = TDate.Date
            End If
            ' lSameDay is True when both ends share a date and the end has no time part.
            lSameDay = FDate.Date = TDate.Date AndAlso TDate.TimeOfDay.TotalSeconds < 1
            lEndAdjusted = False
            ' A date-only range, a same-day range ending at midnight, or any end at midnight is
            ' stretched to 23:59:59 of the end day, so the last day is included. Example: start
            ' and end both at midnight of the same day become 00:00:00 to 23:59:59 of that day.
            If Not lEndWithTime OrElse lSameDay OrElse TDate.TimeOfDay.TotalSeconds < 1 Then
                lEndAdjusted = True
                TDate = TDate.AddDays(1).AddSeconds(-1)
            End If

            ' The check runs after the adjustment, so an end at midnight of the start day no
            ' longer counts as before the start.
            If FDate > TDate Then
                Throw New Exception(p.a(-863890140))
            End If
            'The implicit max splits (number of units in between the range boundaries)
            Dim iSplits_Seconds As Long = DateDiff(DateInterval.Second, FDate, TDate) + 1
            ' Minutes and hours are counted between boundaries truncated to that unit, plus one
            ' when either end has a time part. Example for a range from midnight on a Monday to
            ' 23:59:59 on the Wednesday of the same week: 259200 seconds, 4319 + 1 = 4320 minutes,
            ' and 71 + 1 = 72 hours.
            Dim iSplits_Minutes As Long = DateDiff(DateInterval.Minute, FDate.AddSeconds(-FDate.Second), TDate.AddSeconds(-TDate.Second)) + If(FDate.TimeOfDay.TotalSeconds > 0 OrElse TDate.TimeOfDay.TotalSeconds > 0, 1, 0)
            Dim iSplits_Hours As Long = DateDiff(DateInterval.Hour, FDate.AddMinutes(-FDate.Minute).AddSeconds(-FDate.Second), TDate.AddMinutes(-TDate.Minute).AddSeconds(-TDate.Second)) + If(FDate.TimeOfDay.TotalMinutes > 0 OrElse TDate.TimeOfDay.TotalMinutes > 0, 1, 0)
            ' Days get one extra for the partial day; in the Monday-to-Wednesday example this
            ' gives 2 + 1 = 3.
            Dim iSplits_Days As Long = DateDiff(DateInterval.Day, FDate.Date, TDate.Date) + If(FDate.TimeOfDay.TotalHours > 0 OrElse TDate.TimeOfDay.TotalHours > 0, 1, 0)
            ' Weeks are counted from the Sunday on or before the start to the Saturday on or after
            ' the end, rounded up. In the example, Sunday to Saturday is 6 days, and ceil(6/7) =
            ' 1.
            Dim iSplits_Weeks As Long = CLng(Math.Ceiling(DateDiff(DateInterval.Day, FDate.Date.AddDays(-FDate.DayOfWeek), TDate.Date.AddDays(6 - TDate.DayOfWeek)) / 7))
            Dim iSplits_Months As Long = 0, iSplits_Years As Long = 0
            Dim d As Date = New Date(FDate.Year, FDate.Month, 1)
            ' Months are counted by stepping from the first day of the start month until reaching
            ' or passing the end, so a range inside one month counts 1.
            Do Until d >= TDate
                d = d.AddMonths(1)
                iSplits_Months += 1
            Loop
            ' Years counts the calendar years touched, inclusive; a range spanning two years gives
            ' 2.
            For yr = FDate.Year To TDate.Year
                iSplits_Years += 1
            Next

            ' The defaults are no unit and a step of one. The Select below replaces them only when
            ' more than one segment is requested.
            m = eSplitDateMode.None
            s = 1
            segs = Segments
            ' With one segment or fewer, the unit stays None and a single row covering the whole
            ' range is produced.
            If segs > 1 Then
                Select Case SplitMode
                    Case eSplitDateMode.None            'Non founded split, return the whole time interval in just one step
                        m = eSplitDateMode.None
                        ' Setting s to 0 makes the clamp further down force a single segment.
                        s = 0

                    Case eSplitDateMode.Auto            'Determine the split from the time range (the LARGER unit is used)
                        ' Auto tries the largest unit first. It takes a unit only when the
                        ' requested segments fit within that unit's count and all smaller units
                        ' are also large enough (more than 24 hours, 60 minutes and 60 seconds).
                        ' In the three-day example with 3 segments, Years, Months and Weeks fail
                        ' on their counts of 1, and Days is chosen with s = 3. If no test passes,
                        ' m stays None and s stays 1.
                        If segs <= iSplits_Years AndAlso iSplits_Years > 1 AndAlso iSplits_Months > 1 AndAlso iSplits_Weeks > 1 AndAlso iSplits_Days > 1 AndAlso iSplits_Hours > 24 AndAlso iSplits_Minutes > 60 AndAlso iSplits_Seconds > 60 Then
                            m = eSplitDateMode.Years
                            s = iSplits_Years
                        ElseIf segs <= iSplits_Months AndAlso iSplits_Months > 1 AndAlso iSplits_Weeks > 1 AndAlso iSplits_Days > 1 AndAlso iSplits_Hours > 24 AndAlso iSplits_Minutes > 60 AndAlso iSplits_Seconds > 60 Then
                            m = eSplitDateMode.Months
                            s = iSplits_Months
                        ElseIf segs <= iSplits_Weeks AndAlso iSplits_Weeks > 1 AndAlso iSplits_Days > 1 AndAlso iSplits_Hours > 24 AndAlso iSplits_Minutes > 60 AndAlso iSplits_Seconds > 60 Then
                            m = eSplitDateMode.Weeks
                            s = iSplits_Weeks
                        ElseIf segs <= iSplits_Days AndAlso iSplits_Days > 1 AndAlso iSplits_Hours > 24 AndAlso iSplits_Minutes > 60 AndAlso iSplits_Seconds > 60 Then
                            m = eSplitDateMode.Days
                            s = iSplits_Days
                        ElseIf segs <= iSplits_Hours AndAlso iSplits_Hours > 1 AndAlso iSplits_Minutes > 60 AndAlso iSplits_Seconds > 60 Then
                            m = eSplitDateMode.Hours
                            s = iSplits_Hours
                        ElseIf segs <= iSplits_Minutes AndAlso iSplits_Minutes > 1 AndAlso iSplits_Seconds > 60 Then
                            m = eSplitDateMode.Minutes
                            s = iSplits_Minutes
                        ElseIf segs <= iSplits_Seconds Then
                            m = eSplitDateMode.Seconds
                            s = iSplits_Seconds
                        End If

                    ' Forced units take the unit count as it is, without the size checks that Auto
                    ' applies.
                    Case eSplitDateMode.Seconds         'Specified split
                        m = eSplitDateMode.Seconds
                        s = iSplits_Seconds
                    Case eSplitDateMode.Minutes
                        m = eSplitDateMode.Minutes
                        s = iSplits_Minutes
                    Case eSplitDateMode.Hours
                        m = eSplitDateMode.Hours
                        s = iSplits_Hours
                    Case eSplitDateMode.Days
                        m = eSplitDateMode.Days
                        s = iSplits_Days
                    Case eSplitDateMode.Weeks
                        m = eSplitDateMode.Weeks
                        s = iSplits_Weeks
                    Case eSplitDateMode.Months
                        m = eSplitDateMode.Months
                        s = iSplits_Months
                    Case eSplitDateMode.Years
                        m = eSplitDateMode.Years
                        s = iSplits_Years
                End Select

            Else
                segs = 1
            End If
            ' A range is never split into more segments than it has units, and never into fewer than one.
            If segs > s Then segs = Math.Max(s, 1)

            ' s becomes the number of units per segment, rounded by CInt with ties going to the
            ' even number. Example: 10 days in 4 segments gives 2.5, rounded to 2, so the rows
            ' cover days 1-2, 3-4 and 5-6, and the last row takes days 7-10.
            s = CInt(s / segs)

            ' The table name records the chosen unit and the step size.
            Dim dt As DataTable = New DataTable(String.Format(p.a(-863889692), m.ToString, s))
            dt.Columns.Add(p.a(-863889678), GetType(String))
            dt.Columns.Add(p.a(-863889790), GetType(String))
            Dim df As Date = FDate         'Date marker to split
            ' A step of zero units cannot advance the marker, so the range is emitted as one row.
            If s <= 0 Then segs = 1

            For f = 1 To segs
                ' The last row always ends at TDate, absorbing any remainder left by the rounded
                ' step.
                Dim lLastSegment As Boolean = f >= segs
                lNoEndTime = True
                Dim dr As DataRow = dt.NewRow
                dr(p.a(-863889678)) = df   ' Assign the FROM date
                If Not lLastSegment Then
                    ' Each unit moves the marker to the start of the next step aligned to that
                    ' unit: January 1 for years, the first of the month for months, a Sunday for
                    ' weeks, midnight for days, and the top of the hour or minute for those units.
                    Select Case m
                        Case eSplitDateMode.Years
                            df = New Date(df.Year + s, 1, 1)
                        Case eSplitDateMode.Months
                            df = df.Date.AddMonths(s).AddDays(1 - df.Day)
                        Case eSplitDateMode.Weeks
                            df = df.Date.AddDays(7 * s - df.DayOfWeek)
                        Case eSplitDateMode.Days
                            df = df.Date.AddDays(s)
                        Case eSplitDateMode.Hours
                            df = df.AddMinutes(s * 60 - df.TimeOfDay.Minutes).AddSeconds(0 - df.TimeOfDay.Seconds)
                        Case eSplitDateMode.Minutes
                            df = df.AddSeconds(s * 60 - df.TimeOfDay.Seconds)
                        Case eSplitDateMode.Seconds
                            df = df.AddSeconds(s)
                        Case Else
                            df = TDate
                    End Select
                Else
                    ' In the three-day example with 3 segments, the rows are Monday 00:00:00 to
                    ' Monday 23:59:59, the same for Tuesday, and Wednesday 00:00:00 to Wednesday
                    ' 23:59:59.
                    df = TDate
                    ' The FROM value is parsed back with CDate from the string column. The last
                    ' THRU keeps TDate as is when the end was stretched. Otherwise one second is
                    ' taken off only when TDate's seconds component is zero, so an end of 14:30:00
                    ' gives 14:29:59.
                    If CDate(dr(p.a(-863889678))) <> df AndAlso Not lEndAdjusted Then
                        lNoEndTime = TDate.TimeOfDay.Seconds <= 0
                    Else
                        lNoEndTime = False
                    End If
                End If
                ' For every row but the last, THRU is the next FROM minus one second, so segments
                ' touch without overlapping.
                dr(p.a(-863889790)) = df.AddSeconds(If(lNoEndTime, -1, 0)) ' Assign the THRU date
                dt.Rows.Add(dr)
            Next

            Return dt
        Catch ex As Exception
            ' Any failure, including the start-after-end check above, is wrapped in a new
            ' exception that carries only the message.
            Throw New Exception(String.Format(p.a(-863889776), ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Splits a date range into segments of the same size, based on the implicit max split (number of units within the range)
    ''' </summary>
    ''' <param name="StartDate">Low limit of the range to evaluate</param>
    ''' <param name="EndDate">High limit of the range to evaluate</param>
    ''' <param name="Segments">Number of segments in which the time range is to be split</param>
    ''' <returns>Data table with two string columns: the start and the end of each segment</returns>
    Public Shared Function SplitDate(StartDate As Date, EndDate As Date, Segments As Integer) As DataTable
        ' Uses Auto, so the unit is chosen from the range itself.
        Return SplitDate(StartDate, EndDate, Segments, eSplitDateMode.Auto)
    End Function

    ''' <summary>
    ''' Retrieves the initials of a full name
    ''' </summary>
    ''' <param name="FullName">Full name to retrieve the initials of</param>
    ''' <param name="NumChars">Length limit to retun from the full name. Zero or less returns one initial per name</param>
    ''' <returns>Full name initials (up to the specified length)</returns>
    Public Shared Function GetNameInitials(FullName As String, NumChars As Integer) As String
        ' Collects letters round-robin, taking one more letter from each name in turn until the
        ' joined text reaches the target length. Letters of the same name stay together in the
        ' output.
        Try
            'Names and last names of sticked names
            Dim n() As String = (If(String.IsNullOrWhiteSpace(FullName), String.Empty, FullName)).Split({p.a(-863837948)}, StringSplitOptions.RemoveEmptyEntries)
            Dim initials() As String = New String(n.Length - 1) {}
            Dim idx As Integer = 0
            For j = 0 To n.Length - 1
                n(j) = RemoveSpecialCharacters(n(j))
                ' idx starts as the total letter count after cleaning.
                idx += n(j).Length
                initials(j) = String.Empty
            Next

            ' The target length is one initial per name when NumChars is zero or less (no more
            ' than the total letter count), and NumChars when that is smaller than the total letter
            ' count. Otherwise it is every letter.
            If NumChars <= 0 Then
                'Return the complete initials (no more than the letters there are)
                idx = Math.Min(n.Length, idx)
            ElseIf NumChars < idx Then
                'Trunc the initials 
                idx = NumChars
            End If

            Dim output As String = String.Empty, pos As Integer = 0
            If n.Length > 0 Then
                ' Example: names of 3, 5 and 5 letters with NumChars 5 take the first letters of
                ' all three, then the second letters of the first two, so the output has two, two
                ' and one letters. With NumChars 0, only the three first letters are taken.
                Do
                    ' Names that are blank or already used up are skipped. Because the target
                    ' never exceeds the total letter count, the loop always ends.
                    If Not String.IsNullOrWhiteSpace(n(pos)) AndAlso initials(pos).Length < n(pos).Length Then initials(pos) &= n(pos)(initials(pos).Length)

                    pos += 1
                    If pos >= n.Length Then pos = 0

                    Dim str As New StringBuilder
                    For j = 0 To initials.Length - 1
                        str.Append(initials(j))
                    Next
                    output = str.ToString
                Loop While Not output.Length >= idx
            End If

            ' One letter is added per pass and the length is checked after each pass, so the
            ' output length equals the target exactly.
            Return output.ToUpper
        Catch ex As Exception
            Throw New Exception(String.Format(p.a(-863889753), ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Retrieves the initials of a full name
    ''' </summary>
    ''' <param name="FullName">Full name to retrieve the initials of</param>
    ''' <returns>Full name initials</returns>
    Public Shared Function GetNameInitials(FullName As String) As String
        Return GetNameInitials(FullName, 0)
    End Function

    ''' <summary>
    ''' Checks whether a string is Base64 encoded
    ''' </summary>
    ''' <param name="str">String to be checked</param>
    ''' <returns>True if the string is Base64 encoded, otherwise, False</returns>
    Public Shared Function IsBase64String(str As String) As Boolean
        Try
            ' Validity is judged only by whether Convert.FromBase64String succeeds; Nothing also
            ' lands in the Catch and returns False.
            Convert.FromBase64String(str)
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Retrieves the string value of enumeration that is defined in the Description attribute, or the string representation if attribute is not defined
    ''' </summary>
    ''' <param name="EnumConstant">Enumeration member to get the string value of</param>
    ''' <returns>String value defined in the Description attribute of enumeration member. If the Description attribute is not present, the conventional string value of the enumeration member is returned instead</returns>
    Public Shared Function GetEnumDescription(EnumConstant As [Enum]) As String
        Try
            If EnumConstant Is Nothing Then Return Nothing

            ' Looks up the public field named after the value. Combined flag values and undefined
            ' numbers have no such field and fall back to ToString.
            Dim fi = EnumConstant.GetType().GetField(EnumConstant.ToString())
            If fi Is Nothing Then Return EnumConstant.ToString
            Dim attr = DirectCast(fi.GetCustomAttributes(GetType(System.ComponentModel.DescriptionAttribute), False), System.ComponentModel.DescriptionAttribute())

            If attr.Length > 0 Then
                Return attr(0).Description
            Else
                Return EnumConstant.ToString()
            End If

        Catch
            ' If even ToString fails, the function returns Nothing.
            Try
                Return EnumConstant.ToString
            Catch
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Retrieves a collection of string values that are defined, by respective order, in the Description attribute of the enumeration members
    ''' </summary>
    ''' <param name="EnumType">Enumeration to get the collection of descriptions of</param>
    ''' <returns>Collection of strings that represent each value of the specified enumeration</returns>
    Public Shared Function GetEnumDescriptions(EnumType As Type) As List(Of String)
        Try
            ' Nothing and non-enum types return Nothing rather than an empty list.
            If EnumType Is Nothing OrElse Not EnumType.IsEnum Then Return Nothing

            Dim ev = [Enum].GetValues(EnumType)
            Dim output = New List(Of String)
            Dim value As Object
            For Each value In ev
                ' Each boxed value is passed to GetEnumDescription, so the list follows the order
                ' of Enum.GetValues, which is sorted by underlying value.
                output.Add(GetEnumDescription(value))
            Next

            Return output
        Catch ex As Exception
            Throw New Exception(String.Format(p.a(-863889856), ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Checks the complexity of a password and retrieves an indication of it
    ''' </summary>
    ''' <param name="password">Password to be checked</param>
    ''' <returns>Complexity index of the specified password</returns>
    Public Shared Function GetPasswordSecurityLevel(password As String) As CLS_ENUMERATORS.eSecurityLevel
        If String.IsNullOrWhiteSpace(password) Then Return CLS_ENUMERATORS.eSecurityLevel.NONE

        ' The score gets one point for each of the four patterns that matches anywhere in the
        ' password, plus one for a length of at least 10, so it ranges from 0 to 5.
        Dim t As Integer = 0

        Dim upperr As New Regex(p.a(-863889823))
        If upperr.Match(password).Success Then t += 1

        Dim lowerr As New Regex(p.a(-863889816))
        If lowerr.Match(password).Success Then t += 1

        Dim numberr As New Regex(p.a(-863889804))
        If numberr.Match(password).Success Then t += 1

        Dim specialr As New Regex(p.a(-863889920))
        If specialr.IsMatch(password) Then t += 1

        If password.Length >= 10 Then t += 1

        ' The score is returned as the eSecurityLevel member with that number. Example: a
        ' 12-character password matching three of the four patterns scores 4.
        Return t
    End Function

    ''' <summary>
    ''' Retrieves the physical address of the computer on the network
    ''' </summary>
    ''' <returns>Physical address of the network interface</returns>
    Public Shared Function PhysicalAddress() As String
        Try
            Dim macAddress = ""
            ' The first source is a WMI query. Any error there is ignored, and the
            ' network-interface lookup below is used instead.
            Try
                Dim mc As New Management.ManagementObjectSearcher(p.a(-863889899), p.a(-863889876))
                Using mc
                    Dim col = mc.Get

                    If col IsNot Nothing AndAlso col.Count > 0 Then
                        For Each mo As Management.ManagementObject In col
                            macAddress = mo(p.a(-863889490))
                            ' Only the first result is considered: an empty value leaves the loop
                            ' and falls through to the lookup below, and a non-empty one is
                            ' returned.
                            If String.IsNullOrWhiteSpace(macAddress) Then
                                Exit For
                            End If

                            Return macAddress
                        Next
                    End If
                End Using
            Catch
            End Try

            Dim ncs As Net.NetworkInformation.NetworkInterface() = Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces

            If ncs IsNot Nothing AndAlso ncs.Length > 0 Then
                ' Sorting by name makes the choice of the first matching interface repeatable
                ' between calls.
                ncs = ncs.OrderBy(Function(s) s.Name).ToArray

                'Lookup for a NIC by its name
                Dim x = ncs.Where(Function(s) s.Name.Equals(p.a(-863888613), StringComparison.OrdinalIgnoreCase) OrElse s.Name.Equals(p.a(-863888601), StringComparison.OrdinalIgnoreCase)).ToArray
                If x IsNot Nothing AndAlso x.Length > 0 Then
                    Dim address As Net.NetworkInformation.PhysicalAddress = x(0).GetPhysicalAddress
                    ' PhysicalAddress.ToString gives the address bytes as hex digits without
                    ' separators.
                    If address IsNot Nothing Then Return address.ToString
                End If

                'Lookup for Ethernet/Wireless NIC
                x = ncs.Where(Function(s) s.NetworkInterfaceType = Net.NetworkInformation.NetworkInterfaceType.Ethernet OrElse s.NetworkInterfaceType = Net.NetworkInformation.NetworkInterfaceType.Wireless80211).ToArray
                If x IsNot Nothing AndAlso x.Length > 0 Then
                    Dim address As Net.NetworkInformation.PhysicalAddress = x(0).GetPhysicalAddress
                    If address IsNot Nothing Then Return address.ToString
                End If
            End If

            ' An empty string is returned when no source produced an address.
            Return String.Empty
        Catch ex As Exception
            Throw New Exception(String.Format(p.a(-863889593), ex.Message))
        End Try
    End Function




    ''' <summary>
    ''' Retrieves the MD5 hash of a string
    ''' </summary>
    ''' <param name="plain_text">String to obtain the hash of</param>
    ''' <returns>MD5 hash of the specified string</returns>
    Public Shared Function GetHash_MD5(plain_text As String) As String
        Try

            ' Nothing is hashed as the empty string, and the text is encoded as UTF-8 before
            ' hashing, so the result depends on that encoding.
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(If(plain_text Is Nothing, String.Empty, plain_text))

            Dim algo As MD5 = MD5.Create()
            Dim hash As Byte() = algo.ComputeHash(bytes)


            Dim sb As New StringBuilder
            For i = 0 To hash.Length - 1
                ' Each of the 16 MD5 bytes is formatted with the same format string and appended
                ' in order.
                sb.Append(hash(i).ToString(p.a(-863889568)))
            Next

            Return sb.ToString
        Catch ex As Exception
            ' Unlike most helpers here, the original exception is attached as the inner exception.
            Throw New Exception(String.Format(p.a(-863889557), ex.Message), ex)
        End Try
    End Function

    ''' <summary>
    ''' Retrieves the SHA256 hash of a string
    ''' </summary>
    ''' <param name="plain_text">String to obtain the hash of</param>
    ''' <returns>SHA256 hash of the specified string</returns>
    Public Shared Function GetHash_SHA256(plain_text As String) As String
        Try

            Dim bytes As Byte() = Encoding.UTF8.GetBytes(If(plain_text Is Nothing, String.Empty, plain_text))

            Dim algo As SHA256 = SHA256.Create()
            Dim hash As Byte() = algo.ComputeHash(bytes)


            Dim sb As New StringBuilder
            For i = 0 To hash.Length - 1
                ' Each of the 32 SHA256 bytes is formatted with the same format string used by
                ' GetHash_MD5.
                sb.Append(hash(i).ToString(p.a(-863889568)))
            Next

            Return sb.ToString
        Catch ex As Exception
            Throw New Exception(String.Format(p.a(-863889664), ex.Message), ex)
        End Try
    End Function

#Region "Ayuda F1"
    ''' <summary>
    ''' Shows the help dialog modally for the control using CONFIG.PATH_STRING and disposes it once
    ''' it closes.
    ''' </summary>
    Public Shared Sub ayudaF1_(ByVal xcontrol As Control)
        Dim frmayuda = New AyudaF1(CONFIG.PATH_STRING, xcontrol)
        frmayuda.ShowDialog()
        frmayuda.Dispose()
    End Sub
    Public Shared Sub ayudaF1_(ByVal xcontrol As Control, ByVal xuser As CLS_USUARIO)
        ' Passes an empty index to the three-argument form.
        ayudaF1_(xcontrol, xuser, String.Empty)
    End Sub
    Public Shared Sub ayudaF1_(ByVal xcontrol As Control, ByVal xuser As CLS_USUARIO, ByVal xindex As String)
        Dim frmayuda = New AyudaF1(CONFIG.PATH_STRING, xcontrol, xindex, xuser)
        frmayuda.ShowDialog()
        frmayuda.Dispose()
    End Sub
    ''' <summary>
    ''' This form passes the message text to the dialog instead of the configured path.
    ''' </summary>
    Public Shared Sub ayudaF1_(ByVal xcontrol As Control, ByVal cmsg As String)
        Dim frmayuda = New AyudaF1(xcontrol, cmsg)
        frmayuda.ShowDialog()
        frmayuda.Dispose()
    End Sub
#End Region

#Region "Nota"
    ''' <summary>
    ''' Shows the note dialog for the control modally and disposes it once it closes; the overloads
    ''' below add the user, an index or a message.
    ''' </summary>
    Public Shared Sub Nota_(ByVal xcontrol As Control)
        Dim frm = New Nota(xcontrol)
        frm.ShowDialog()
        frm.Dispose()
    End Sub
    Public Shared Sub Nota_(ByVal xcontrol As Control, ByVal xuser As CLS_USUARIO)
        ' Passes an empty index to the three-argument form.
        Nota_(xcontrol, xuser, String.Empty)
    End Sub
    Public Shared Sub Nota_(ByVal xcontrol As Control, ByVal xuser As CLS_USUARIO, ByVal xindex As String)
        Dim frm = New Nota(xcontrol, xuser, xindex)
        frm.ShowDialog()
        frm.Dispose()
    End Sub
    Public Shared Sub Nota_(ByVal xcontrol As Control, ByVal cmsg As String)

        Dim frm = New Nota(xcontrol, cmsg)
        frm.ShowDialog()
        frm.Dispose()
    End Sub
#End Region

#Region "Ayuda F4"
    ''' <summary>
    ''' Opens the lookup dialog over dt with up to three column and title pairs and returns the row
    ''' the user picked. It returns Nothing when the table is missing or empty (a warning is shown),
    ''' when nothing was picked, or after an error.
    ''' </summary>
    Public Shared Function ayudaF4_(ByVal dt As DataTable, ByVal Filtro As String, ByVal Titulo As String, ByVal Campo1 As String, ByVal Titulo1 As String, Optional ByVal Campo2 As String = "", Optional ByVal Titulo2 As String = "", Optional ByVal Campo3 As String = "", Optional ByVal Titulo3 As String = "") As DataRow
        Dim DrResp As DataRow = Nothing
        Dim FilaR As DataRow = Nothing
        Try
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    Dim Fm As New ayuda
                    Fm.DataSource = dt
                    Fm.Filtro = Filtro
                    Fm.Caption = Titulo
                    Fm.Campo1 = Campo1
                    Fm.Campo2 = Campo2
                    Fm.Campo3 = Campo3
                    Fm.Titulo1 = Titulo1
                    Fm.Titulo2 = Titulo2
                    Fm.Titulo3 = Titulo3
                    ' SelectedRow is read after ShowDialog returns and before Dispose.
                    Fm.ShowDialog()
                    FilaR = Fm.SelectedRow
                    Fm.Dispose()
                Else
                    MessageBox.Show(p.a(-863889638), p.a(-863863253), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            Else
                MessageBox.Show(p.a(-863889638), p.a(-863863253), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            DrResp = FilaR
        Catch ex As Exception
            MessageBox.Show(p.a(-863891262) & ex.Message)
        End Try
        Return DrResp
    End Function

    ''' <summary>
    ''' Same flow as ayudaF4_, but with the AyudaF4 form, which takes its settings through the
    ''' constructor; Descripcion becomes the window title.
    ''' </summary>
    Public Shared Function ayuda_F4(ByVal Descripcion As String, ByVal TablaAyuda As DataTable, ByVal PalabraFiltro As String, ByVal Columna1 As String, ByVal TituloColumna1 As String, Optional ByVal Columna2 As String = "", Optional ByVal TituloColumna2 As String = "", Optional ByVal Columna3 As String = "", Optional ByVal TituloColumna3 As String = "") As DataRow
        Dim DrResp As DataRow = Nothing
        Dim FilaR As DataRow = Nothing
        Try
            If TablaAyuda IsNot Nothing Then
                If TablaAyuda.Rows.Count > 0 Then
                    Dim Fm As New AyudaF4(TablaAyuda, PalabraFiltro, Columna1, TituloColumna1, Columna2, TituloColumna2, Columna3, TituloColumna3)
                    Fm.Text = Descripcion
                    Fm.ShowDialog()
                    FilaR = Fm.RowSelected
                    Fm.Dispose()
                Else
                    MessageBox.Show(p.a(-863889638), p.a(-863863253), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            Else
                MessageBox.Show(p.a(-863889638), p.a(-863863253), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            DrResp = FilaR
        Catch ex As Exception
            MessageBox.Show(p.a(-863891243) & ex.Message)
        End Try
        Return DrResp
    End Function

    Public Shared Function ayudaF4x_(ByVal dt As DataTable, ByVal Filtro As String, ByVal Titulo As String, ByVal Campo1 As String, ByVal Titulo1 As String, Optional ByVal Campo2 As String = "", Optional ByVal Titulo2 As String = "", Optional ByVal Campo3 As String = "", Optional ByVal Titulo3 As String = "", Optional ByVal Campo4 As String = "", Optional ByVal Titulo4 As String = "") As DataRow
        Dim DrResp As DataRow = Nothing
        Dim FilaR As DataRow = Nothing
        Try
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    ' Clone copies only the structure, which allows changing column types, since
                    ' DataColumn.DataType cannot be changed once a table holds rows.
                    Dim dt2 As DataTable = dt.Clone

                    For Each dc As DataColumn In dt2.Columns
                        ' Every column is switched to the single type named by the string, and
                        ' ImportRow then converts each value to that type.
                        If Not dc.DataType.Equals(Type.GetType(p.a(-863875280))) Then
                            dc.DataType = Type.GetType(p.a(-863875280))
                        End If
                    Next
                    For Each dR As DataRow In dt.Rows
                        dt2.ImportRow(dR)
                    Next

                    Dim Fm As New ayudaF4x
                    Fm.DataSource = dt2
                    Fm.Filtro = Filtro
                    Fm.Caption = Titulo
                    Fm.Campo1 = Campo1
                    Fm.Campo2 = Campo2
                    Fm.Campo3 = Campo3
                    Fm.Campo4 = Campo4
                    Fm.Titulo1 = Titulo1
                    Fm.Titulo2 = Titulo2
                    Fm.Titulo3 = Titulo3
                    Fm.Titulo4 = Titulo4
                    Fm.ShowDialog()
                    FilaR = Fm.SelectedRow
                    Fm.Dispose()
                Else
                    MessageBox.Show(p.a(-863889638), p.a(-863863253), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            Else
                MessageBox.Show(p.a(-863889638), p.a(-863863253), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            DrResp = FilaR
        Catch ex As Exception
            MessageBox.Show(p.a(-863891262) & ex.Message)
        End Try
        Return DrResp
    End Function

    ''' <summary>
    ''' Same conversion and dialog flow as ayudaF4x_, with six column pairs and the btnFactura flag
    ''' passed to the form.
    ''' </summary>
    Public Shared Function ayudaF4x__CxC(ByVal dt As DataTable, ByVal Filtro As String, ByVal Titulo As String, ByVal btnFactura As Boolean, ByVal Campo1 As String, ByVal Titulo1 As String, Optional ByVal Campo2 As String = "", Optional ByVal Titulo2 As String = "", Optional ByVal Campo3 As String = "", Optional ByVal Titulo3 As String = "", Optional ByVal Campo4 As String = "", Optional ByVal Titulo4 As String = "", Optional ByVal Campo5 As String = "", Optional ByVal Titulo5 As String = "", Optional ByVal Campo6 As String = "", Optional ByVal Titulo6 As String = "") As DataRow
        Dim DrResp As DataRow = Nothing
        Dim FilaR As DataRow = Nothing
        Try
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    Dim dt2 As DataTable = dt.Clone
                    For Each dc As DataColumn In dt2.Columns
                        If Not dc.DataType.Equals(Type.GetType(p.a(-863875280))) Then
                            dc.DataType = Type.GetType(p.a(-863875280))
                        End If
                    Next
                    For Each dR As DataRow In dt.Rows
                        dt2.ImportRow(dR)
                    Next
                    Dim Fm As New ayudaF4x__CxC
                    Fm.DataSource = dt2
                    Fm.Filtro = Filtro
                    Fm.Caption = Titulo
                    Fm.Campo1 = Campo1
                    Fm.Campo2 = Campo2
                    Fm.Campo3 = Campo3
                    Fm.Campo4 = Campo4
                    Fm.Campo5 = Campo5
                    Fm.Campo6 = Campo6
                    Fm.Titulo1 = Titulo1
                    Fm.Titulo2 = Titulo2
                    Fm.Titulo3 = Titulo3
                    Fm.Titulo4 = Titulo4
                    Fm.Titulo5 = Titulo5
                    Fm.Titulo6 = Titulo6
                    Fm.btnFactura = btnFactura
                    Fm.ShowDialog()
                    FilaR = Fm.SelectedRow
                    Fm.Dispose()
                Else
                    MessageBox.Show(p.a(-863889638), p.a(-863863253), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            Else
                MessageBox.Show(p.a(-863889638), p.a(-863863253), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            DrResp = FilaR
        Catch ex As Exception
            MessageBox.Show(p.a(-863891228) & ex.Message)
        End Try
        Return DrResp
    End Function

    ''' <summary>
    ''' Opens the payments dialog with the account, reference, balance, cutoff date and empty-window
    ''' flag. It returns True when the dialog closes normally and False after an error.
    ''' </summary>
    Public Shared Function frmPagosAfacturas(ByVal CveCtaContable As String, ByVal Referencia As String, ByVal Saldo As String, ByVal FhaCorte As DateTime, ByVal lEsconderVentanaVacia As Boolean) As Boolean
        Try
            Dim frmV As New frmPagosAfactura
            frmV.CveCtaContable = CveCtaContable
            frmV.Referencia = Referencia
            frmV.Saldo = Saldo
            frmV.FhaCorte = FhaCorte
            frmV.lEsconderVentanaVacia = lEsconderVentanaVacia
            frmV.ShowDialog()
            frmV.Dispose()
            Return True
        Catch ex As Exception
            MessageBox.Show(p.a(-863891206) & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the dialog's Valores array, or Nothing after an error. dt is handed over without the
    ''' empty-table check that the other lookups make.
    ''' </summary>
    Public Shared Function ayudaMultiple_(ByVal dt As DataTable, ByVal Display As String, ByVal Value As String) As Array
        Dim Arr As Array = Nothing
        Try
            Dim Fm As New ayudaMultiple
            Fm.DataSource = dt
            Fm.Display = Display
            Fm.Valor = Value
            Fm.ShowDialog()
            Arr = Fm.Valores
            Fm.Dispose()
        Catch ex As Exception
            MessageBox.Show(p.a(-863891308) & ex.Message)
        End Try
        Return Arr
    End Function
    ''' <summary>
    ''' Filtro goes in through Seleccion and the same property is read back trimmed, so it carries
    ''' both the initial selection and the user's result. An empty string comes back when the table
    ''' is missing or empty.
    ''' </summary>
    Public Shared Function ayudaMultiplex_(ByVal dt As DataTable, ByVal Filtro As String, ByVal Titulo As String, ByVal Campo1 As String, ByVal Titulo1 As String, Optional ByVal Campo2 As String = "", Optional ByVal Titulo2 As String = "", Optional ByVal Campo3 As String = "", Optional ByVal Titulo3 As String = "", Optional ByVal Campo4 As String = "", Optional ByVal Titulo4 As String = "") As String
        Dim ListaSeleccion As String = String.Empty
        Dim ayudaMultiplex As ayudaMultiplex = Nothing
        Try
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    ayudaMultiplex = New ayudaMultiplex
                    With ayudaMultiplex
                        .DataSource = dt
                        .Seleccion = Filtro
                        .Caption = Titulo
                        .Campo1 = Campo1
                        .Campo2 = Campo2
                        .Campo3 = Campo3
                        .Campo4 = Campo4
                        .Titulo1 = Titulo1
                        .Titulo2 = Titulo2
                        .Titulo3 = Titulo3
                        .Titulo4 = Titulo4
                        ' TopMost keeps the dialog above other windows while it is open.
                        .TopMost = True
                        .ShowDialog()
                    End With
                Else
                    MessageBox.Show(p.a(-863889638), p.a(-863863253), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            Else
                MessageBox.Show(p.a(-863889638), p.a(-863863253), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            If ayudaMultiplex IsNot Nothing Then
                ListaSeleccion = ayudaMultiplex.Seleccion.Trim
                ayudaMultiplex.Dispose()
            End If
        Catch ex As Exception
            MessageBox.Show(p.a(-863891283) & ex.Message)
        End Try
        Return ListaSeleccion
    End Function

#End Region

    ''' <summary>
    ''' Shows the login form for the user. It returns False when the form reports bSalir, True
    ''' otherwise, and the default False after an error shown in a message box; the form is disposed
    ''' in Finally on every path.
    ''' </summary>
    Public Shared Function login_(ByVal xUsr As CLS_USUARIO) As Boolean
        Dim xUsr2 As CLS_USUARIO = Nothing
        Dim frmL As New xLogin(xUsr)
        Try
            frmL.ShowDialog()
            If frmL.bSalir Then
                Return False
            End If
            xUsr = xUsr2
            Return True
        Catch ex As Exception
            MessageBox.Show(p.a(-863891387) & ex.Message)
        Finally
            frmL.Dispose()
        End Try
    End Function
    '######################################################
    Public Shared Function llenaTabla_(ByVal Query As String, ByVal ConnString As String) As DataTable
        Dim Tbl As DataTable = Nothing
        Try
            Dim Fm As New frmLlenaTabla(Query, ConnString)
            Fm.ShowDialog()
            Tbl = Fm.Tabla
            Fm.Dispose()
        Catch ex As Exception
            MessageBox.Show(p.a(-863891374) & ex.TargetSite.Name & p.a(-863865634) & ex.Message, p.a(-863836065), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return Tbl
    End Function
    '############################################
    Public Shared Sub Shortcuts_(ByVal keys() As String, ByVal desc() As String)
        Dim Fm As Teclas = Nothing
        Try
            Fm = New Teclas(keys, desc)
            Fm.ShowDialog()
        Catch
        Finally
            Fm.Dispose()
        End Try
    End Sub


    ''' <summary>
    ''' Opens the messages dialog for the user; errors are ignored and the form is disposed in
    ''' Finally.
    ''' </summary>
    Public Shared Sub Mensajes_(ByVal USUARIO As CLS_USUARIO)
        Dim Fm As Mensajes = Nothing
        Try
            Fm = New Mensajes(USUARIO)
            Fm.ShowDialog()
        Catch
        Finally
            Fm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Formats the fixed query with the escaped user id and returns its scalar result as an Integer
    ''' from CONFIG.PassConnectionString. There is no Try here, so errors propagate to the caller.
    ''' </summary>
    Public Shared Function CheckNewMessage_(ByVal nUsrId As String) As Integer
        Dim strquery As String = p.a(-863891333)
        Return SqlHelper.ExecuteScalar(String.Format(strquery, sqlEscape(nUsrId)), CONFIG.PassConnectionString)
    End Function

    Public Shared Function CheckNewBanderas_(ByVal nUsrId As String) As DataTable
        ' Builds the current time from hours, minutes and seconds, each formatted with the same
        ' format string, then inserts it with today's date and the escaped user id into the second
        ' query. Errors propagate to the caller.
        Dim strSql As String = p.a(-863890976), strNow As String = String.Format(strSql, Format(Date.Now.TimeOfDay.Hours, p.a(-863840338)), Format(Date.Now.TimeOfDay.Minutes, p.a(-863840338)), Format(Date.Now.TimeOfDay.Seconds, p.a(-863840338)))
        Dim strQuery As String = String.Format(p.a(-863890958), sqlEscape(nUsrId), Format(Date.Now, p.a(-863833883)), strNow)
        Return SqlHelper.ExecuteDatatable(strQuery, CONFIG.PassConnectionString)
    End Function
    '#########################################################################################################
    Public Shared Function Calculadora_(ByVal sender As Object) As Integer
        Dim Fm As Calculadora = Nothing
        Try
            Fm = New Calculadora
            Fm.Calcula_(sender)
            ' Return Nothing in an Integer function yields 0, so 0 means success and -1 means the
            ' calculator threw.
            Return Nothing
        Catch
            Return -1
        Finally
            Fm.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' The parameterless form just shows the calculator modally; errors are ignored.
    ''' </summary>
    Public Shared Sub Calculadora_()
        Dim Fm As Calculadora = Nothing
        Try
            Fm = New Calculadora
            Fm.ShowDialog()
        Catch
        Finally
            Fm.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Runs the calendar against sender, returning 0 on success and -1 when it throws, and disposes
    ''' the form either way.
    ''' </summary>
    Public Shared Function Calendario_(ByVal sender As Object) As Integer
        Dim Fm As Calendario = Nothing
        Try
            Fm = New Calendario
            Fm.Fecha_(sender)
            Return Nothing
        Catch
            Return -1
        Finally
            Fm.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Shows the calendar modally on its own; errors are ignored.
    ''' </summary>
    Public Shared Sub Calendario_()
        Dim Fm As Calendario = Nothing
        Try
            Fm = New Calendario
            Fm.ShowDialog()
        Catch
        Finally
            Fm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Shows the agenda modally, ignores errors and disposes the form in Finally.
    ''' </summary>
    Public Shared Sub Agenda_()
        Dim Fm As Agenda = Nothing
        Try
            Fm = New Agenda
            Fm.ShowDialog()
        Catch
        Finally
            Fm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the password dialog closes with OK; an exception gives False.
    ''' </summary>
    Public Shared Function ChPass_(ByRef xUsr As CLS_USUARIO) As Boolean
        Dim frmc As New ChPass(xUsr)
        Try
            Return frmc.ShowDialog() = DialogResult.OK
        Catch
        Finally
            frmc.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Same as the single-argument form, but also passes formPermisivos to the dialog.
    ''' </summary>
    Public Shared Function ChPass_(ByRef xUsr As CLS_USUARIO, ByVal formPermisivos As Object) As Boolean
        Dim frmc As New ChPass(xUsr, formPermisivos)
        Try
            Return frmc.ShowDialog() = DialogResult.OK
        Catch
        Finally
            frmc.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Maps Alt shortcuts to the shared tools: S opens the calculator, D the agenda, C the
    ''' calendar, M messages, L password change and P questions. M and L are skipped when no user is
    ''' given, and any exception from a tool is swallowed.
    ''' </summary>
    Public Shared Sub Teclas_(ByVal sender As Object, ByVal e As KeyEventArgs, Optional ByVal USUARIO As CLS_USUARIO = Nothing)
        Try
            If e.KeyCode = Keys.S And e.Alt Then
                'Calculadora
                Calculadora_(sender)
            ElseIf e.KeyCode = Keys.D And e.Alt Then
                'Agenda
                Agenda_()
            ElseIf e.KeyCode = Keys.C And e.Alt Then
                'Calendario
                Calendario_(sender)
            ElseIf e.KeyCode = Keys.M And e.Alt Then
                'Mensajes
                If USUARIO IsNot Nothing Then
                    Mensajes_(USUARIO)
                End If
            ElseIf e.KeyCode = Keys.L And e.Alt Then
                'Cambiar contraseña
                If USUARIO IsNot Nothing Then
                    ChPass_(USUARIO)
                End If
            ElseIf e.KeyCode = Keys.P And e.Alt Then
                'Preguntas
                Dim frm As New Preguntas
                With frm
                    ' Copies the user's initials, name and level to the questions form before
                    ' showing it.
                    .userInitials = USUARIO.Iniciales
                    .userName = USUARIO.Nombre
                    .userLevel = USUARIO.Nivel
                    .ShowDialog()
                    .Dispose()
                End With
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Same shortcuts as Teclas_, but returns 1 when the messages dialog was opened and 0 for every
    ''' other key or after an error.
    ''' </summary>
    Public Shared Function Teclas1_(ByVal sender As Object, ByVal e As KeyEventArgs, Optional ByVal USUARIO As CLS_USUARIO = Nothing) As Integer
        Dim rs As Integer = 0
        Try
            If e.KeyCode = Keys.S And e.Alt Then
                'Calculadora
                Calculadora_(sender)
            ElseIf e.KeyCode = Keys.D And e.Alt Then
                'Agenda
                Agenda_()
            ElseIf e.KeyCode = Keys.C And e.Alt Then
                'Calendario
                Calendario_(sender)
            ElseIf e.KeyCode = Keys.M And e.Alt Then
                'Mensajes
                If USUARIO IsNot Nothing Then
                    Mensajes_(USUARIO)
                    rs = 1
                End If
            ElseIf e.KeyCode = Keys.L And e.Alt Then
                'Cambiar contraseña
                If USUARIO IsNot Nothing Then
                    ChPass_(USUARIO)
                End If
            ElseIf e.KeyCode = Keys.P And e.Alt Then
                'Preguntas
                Dim frm As New Preguntas
                With frm
                    .userInitials = USUARIO.Iniciales
                    .userName = USUARIO.Nombre
                    .userLevel = USUARIO.Nivel
                    .ShowDialog()
                    .Dispose()
                End With
            End If
        Catch
        End Try
        Return rs
    End Function

    ''' <summary>
    ''' Copies the grid's DataTable into a COM automation object through late binding. Headers from
    ''' the first table style go in row 1, followed by one row per data row, with columns matched by
    ''' mapping name. The Encabezados and Campos arrays hold at most 300 columns.
    ''' </summary>
    Public Shared Sub ExportaDataGrid2Excel(ByVal Datos As DataGrid)
        Dim Fila As Integer, Columna As Integer, Fils As Integer, w As Object = Nothing
        Dim Encabezados(299) As String, Campos(299) As String

        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show(p.a(-863891197), p.a(-863863253), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            Fils = 1
            Fila = 0
            Columna = 0
            ' Column order and headers come from the first table style, not from the DataTable, so
            ' columns without a style are not exported.
            If Datos.TableStyles(0) IsNot Nothing Then
                Dim dtgst As DataGridTableStyle = Datos.TableStyles(0)
                For Each dtgs As DataGridColumnStyle In dtgst.GridColumnStyles
                    Encabezados(Columna) = dtgs.HeaderText
                    Campos(Columna) = dtgs.MappingName
                    Columna += 1
                Next
            End If

            Try
                ' If the COM object cannot be created, an information message is shown and nothing
                ' is exported.
                w = CreateObject(p.a(-863891160), String.Empty)
            Catch
                MessageBox.Show(p.a(-863890752), p.a(-863890696), MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End Try

            ' Before any cell is written, these calls set a property to 1, invoke a method on a
            ' child object, and invoke a method on the first item of another collection, in that
            ' order.
            CallByName(w, p.a(-863890806), CallType.Let, 1)
            CallByName(CallByName(w, p.a(-863890780), CallType.Get), p.a(-863836715), CallType.Method)
            CallByName(CallByName(w, p.a(-863890764), CallType.Get, 1), p.a(-863890873), CallType.Method)
            MessageBox.Show(p.a(-863890862), p.a(-863890917), MessageBoxButtons.OK, MessageBoxIcon.Information)

            For Fila = 0 To Columna - 1
                ' Cells are addressed by one-based row and column, so Fila + 1 converts the
                ' zero-based column index.
                CallByName(CallByName(w, p.a(-863890884), CallType.Get, Fils, Fila + 1), p.a(-863868812), CallType.Let, Encabezados(Fila))
            Next Fila
            Fils = Fils + 1

            ' DataSource must be a DataTable here; CType fails for other sources and the outer
            ' Catch reports it.
            For Each dr As DataRow In CType(Datos.DataSource, DataTable).Rows
                Fila = 1
                For Fila = 0 To Columna - 1
                    Try
                        ' A value that cannot be written is skipped, so one bad cell does not stop
                        ' the export.
                        CallByName(CallByName(w, p.a(-863890884), CallType.Get, Fils, Fila + 1), p.a(-863868812), CallType.Let, dr(Campos(Fila)))
                    Catch
                    End Try
                Next Fila
                Fils = Fils + 1
            Next
            ' A Boolean property is set to True only after all cells are written.
            CallByName(w, p.a(-863890488), CallType.Let, True)
        Catch ex As Exception
            MessageBox.Show(p.a(-863890474) & ex.Message)
        Finally
            ' The COM reference is released on every path once it was created.
            If w IsNot Nothing Then Marshal.ReleaseComObject(w)
        End Try
    End Sub

    ''' <summary>
    ''' Decrypts a stored connection string, then inserts the subject, target and body, each
    ''' escaped, into a fixed statement. It returns the ExecuteNonQuery result, or -1 after showing
    ''' an error.
    ''' </summary>
    Public Shared Function SendMail(subject As String, target As String, body As String) As Integer
        Try
            Dim ConnString As String = CLS_Encryption.AES256_Decrypt(p.a(-863890442))
            Return SqlHelper.ExecuteNonQuery(p.a(-863890497) & sqlEscape(subject) & p.a(-863890584) _
            & p.a(-863837149) & sqlEscape(target) & p.a(-863837149) _
            & p.a(-863890573) & sqlEscape(body) & p.a(-863890566), ConnString)
        Catch ex As Exception
            MessageBox.Show(p.a(-863890683) & ex.Message)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Inserts a second copy of the search string in front of each occurrence. The index then
    ''' advances by 2 from the match start, which steps over both copies when the searched text is
    ''' one character long; for a one-character mark m, the text amb becomes ammb. Nothing or empty
    ''' input returns an empty string.
    ''' </summary>
    Public Shared Function sqlEscape(s As String) As String
        Dim output As String = String.Empty
        Dim idx As Integer = 0
        If Not String.IsNullOrEmpty(s) Then
            output = s
            Do
                idx = output.IndexOf(p.a(-863844697), idx)
                If idx < 0 Then
                    Exit Do
                End If
                output = output.Insert(idx, p.a(-863844697))
                idx += 2
            Loop
        End If
        Return output
    End Function

    ''' <summary>
    ''' Modes for SplitDate: None returns one row covering the whole range, Auto lets SplitDate
    ''' choose the unit, and the other values force a unit.
    ''' </summary>
    Public Enum eSplitDateMode As Integer
        None = 0
        Auto = 1
        Seconds = 2
        Minutes = 3
        Hours = 4
        Days = 5
        Weeks = 6
        Months = 7
        Years = 8
    End Enum

    ''' <summary>
    ''' Cut point for StringLimit; any value other than CutAtStart and CutInHalf behaves like
    ''' CutAtEnd.
    ''' </summary>
    Public Enum eStringLimitMethod As Integer
        CutAtEnd = 0
        CutAtStart = 1
        CutInHalf = 2
    End Enum
End Class
