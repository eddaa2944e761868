' Provides shared date helpers: Spanish month names by number, the current culture's short date
' pattern, parsing of day-first date strings, and the short date pattern read from the user's
' registry settings. ParseExact depends on GetCurrentDateFormats to re-format the date it parses.
Imports System.Globalization
Imports Microsoft.Win32

Namespace BusinessLayer
    Public Class CLS_DateTime

        ''' <summary>
        ''' Values start at 1, so each member's value equals its calendar month number.
        ''' </summary>
        Enum eMonthNames
            ''' <summary>
            ''' Enero
            ''' </summary>
            Enero = 1
            ''' <summary>
            ''' Febrero
            ''' </summary>
            Febrero
            ''' <summary>
            ''' Marzo
            ''' </summary>
            Marzo
            ''' <summary>
            ''' Abril
            ''' </summary>
            Abril
            ''' <summary>
            ''' Mayo
            ''' </summary>
            Mayo
            ''' <summary>
            ''' Junio
            ''' </summary>
            Junio
            ''' <summary>
            ''' Julio
            ''' </summary>
            Julio
            ''' <summary>
            ''' Agosto
            ''' </summary>
            Agosto
            ''' <summary>
            ''' Septiembre
            ''' </summary>
            Septiembre
            ''' <summary>
            ''' Octubre
            ''' </summary>
            Octubre
            ''' <summary>
            ''' Noviembre
            ''' </summary>
            Noviembre
            ''' <summary>
            ''' Diciembre
            ''' </summary>
            Diciembre
        End Enum

        ''' <summary>
        ''' Enum.GetNames returns names in ascending value order, so index 0 holds Enero and index
        ''' 11 holds Diciembre.
        ''' </summary>
        Public Shared MonthArray() As String = System.Enum.GetNames(GetType(eMonthNames))
        Public Shared Function GetMonthName_ESMX(ByVal MonthNumber As Integer) As String

            Dim MonthName As String = Nothing

            Try

                ' Any number outside 1 to 12 skips the lookup and returns Nothing instead of
                ' raising an error.
                If MonthNumber > 0 AndAlso MonthNumber < 13 Then

                    ' Shifts the 1-based month to the 0-based array index, for example 3 reads
                    ' MonthArray(2), "Marzo".
                    MonthName = MonthArray(MonthNumber - 1)
                End If


            Catch ex As Exception
                ' The rethrown exception keeps only the message text of the original error.
                Dim result = String.Format("Error al capturar el parámetro {0}", ex.Message)
                System.Console.WriteLine(result)
                Throw New Exception(result)
            End Try

            Return MonthName

        End Function


        Public Shared Function GetCurrentDateFormats() As String

            Return CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern

        End Function


        Public Shared Function ParseExact(ByVal DateString As String) As DateTime

            Dim formatsDate() As String
            Dim _Return As DateTime

            Try
                ' Every format puts the day first. Dot-separated strings may use two- or
                ' four-digit years, while slash-separated strings need a four-digit year and a
                ' two-digit day.
                formatsDate = New String() {"dd.MM.yyyy", "dd.M.yyyy", "d.M.yyyy", "d.MM.yyyy", "dd.MM.yy", "dd.M.yy", "d.MM.yy", "d.M.yy", "dd/MM/yyyy", "dd/M/yyyy"}

                Dim d = DateTime.ParseExact(DateString, formatsDate, CultureInfo.CurrentCulture, DateTimeStyles.None)

                ' The parsed date is written out with the current short pattern, and that text is
                ' then converted back into the DateTime result.
                _Return = d.ToString(GetCurrentDateFormats())

            Catch ex As Exception
                ' Any parse or conversion failure reaches the caller as a FormatException carrying
                ' only the original message.
                Throw New FormatException(ex.Message)
            End Try


            Return _Return

        End Function

        ''' <summary>
        ''' Get the short date format of the user's regional settings
        ''' </summary>
        Public Shared Function GetCurrentDateFormatsCustom() As String
            Try
                Dim RegKey As RegistryKey
                Dim DateFormat As String

                ' The key is opened read-only, and a missing key yields an empty string.
                RegKey = Registry.CurrentUser.OpenSubKey("Control Panel\International", False)

                If RegKey Is Nothing Then
                    ' There is no such key in the registry
                    DateFormat = String.Empty
                Else
                    ' Read registry value
                    DateFormat = RegKey.GetValue("sShortDate", 0)
                    RegKey.Close()
                End If

                Return DateFormat

            Catch
                ' Any error while reading the registry also yields an empty string.
                Return String.Empty

            End Try
        End Function

    End Class
End Namespace
