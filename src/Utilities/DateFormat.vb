Imports System.Windows.Forms

Namespace Utilities
Public Class DateFormat

    ''' <summary>
    ''' Builds year-month-day with hyphens and, when IncludeTime is set, adds "T" plus
    ''' hour:minute:second, padding every part but the year to two digits by hand; milliseconds are
    ''' dropped.
    ''' </summary>
    Function ConverDateToString(ByVal varDate As DateTime, ByVal IncludeTime As Boolean) As String
        Dim sdate As String = ""
        ' Year 1 is the value of an unset DateTime; it prints as 1900, with its month and day
        ' kept.
        If varDate.Year = 1 Then
            sdate = "1900"
        Else
            ' The year is not padded, so years below 1000 print with fewer than four digits.
            sdate = varDate.Year
        End If

        ' A one-character value is 1 to 9 and gets a leading zero: month 3 gives "-03", month 11
        ' gives "-11".
        If CStr(varDate.Month).Length = 1 Then
            sdate = sdate & "-0" & varDate.Month
        Else
            sdate = sdate & "-" & varDate.Month
        End If
        If CStr(varDate.Day).Length = 1 Then
            sdate = sdate & "-0" & varDate.Day
        Else
            sdate = sdate & "-" & varDate.Day
        End If

        If IncludeTime = True Then
            sdate = sdate + "T"

            If CStr(varDate.Hour).Length = 1 Then
                sdate = sdate & "0" & varDate.Hour
            Else
                sdate = sdate & varDate.Hour
            End If

            sdate = sdate + ":"

            If CStr(varDate.Minute).Length = 1 Then
                sdate = sdate & "0" & varDate.Minute
            Else
                sdate = sdate & varDate.Minute
            End If

            sdate = sdate + ":"

            If CStr(varDate.Second).Length = 1 Then
                sdate = sdate & "0" & varDate.Second
            Else
                sdate = sdate & varDate.Second
            End If

        End If

        Return sdate
    End Function

    ''' <summary>
    ''' Appends the abbreviations in calendar order, so an item's position plus one matches what
    ''' GetMonthIndex returns for it; nothing is cleared first, so a second call on the same box
    ''' doubles the list.
    ''' </summary>
    Sub LoadMonths(ByRef drpMonth As ComboBox)
        drpMonth.Items.Add("Jan")
        drpMonth.Items.Add("Feb")
        drpMonth.Items.Add("Mar")
        drpMonth.Items.Add("Apr")
        drpMonth.Items.Add("May")
        drpMonth.Items.Add("Jun")
        drpMonth.Items.Add("Jul")
        drpMonth.Items.Add("Aug")
        drpMonth.Items.Add("Sep")
        drpMonth.Items.Add("Oct")
        drpMonth.Items.Add("Nov")
        drpMonth.Items.Add("Dec")

        ' Selects the current month by value, formatted with the current culture, so it only takes
        ' hold when that abbreviation equals one of the strings above.
        drpMonth.SelectedItem = Format(Now, "MMM")
    End Sub

    ''' <summary>
    ''' Maps an abbreviation from LoadMonths to 1-12; any other text leaves the Integer at its
    ''' default and returns 0.
    ''' </summary>
    Function GetMonthIndex(ByVal Month As String) As Integer
        Dim MonthIndex As Integer
        If Month = "Jan" Then
            MonthIndex = 1
        ElseIf Month = "Feb" Then
            MonthIndex = 2
        ElseIf Month = "Mar" Then
            MonthIndex = 3
        ElseIf Month = "Apr" Then
            MonthIndex = 4
        ElseIf Month = "May" Then
            MonthIndex = 5
        ElseIf Month = "Jun" Then
            MonthIndex = 6
        ElseIf Month = "Jul" Then
            MonthIndex = 7
        ElseIf Month = "Aug" Then
            MonthIndex = 8
        ElseIf Month = "Sep" Then
            MonthIndex = 9
        ElseIf Month = "Oct" Then
            MonthIndex = 10
        ElseIf Month = "Nov" Then
            MonthIndex = 11
        ElseIf Month = "Dec" Then
            MonthIndex = 12
        End If

        Return MonthIndex
    End Function

    ''' <summary>
    ''' Inverse of GetMonthIndex; values outside 1 to 12 return an empty string.
    ''' </summary>
    Function GetMonthName(ByVal MonthIndex As Integer) As String
        Dim Month As String = ""
        If MonthIndex = 1 Then
            Month = "Jan"
        ElseIf MonthIndex = 2 Then
            Month = "Feb"
        ElseIf MonthIndex = 3 Then
            Month = "Mar"
        ElseIf MonthIndex = 4 Then
            Month = "Apr"
        ElseIf MonthIndex = 5 Then
            Month = "May"
        ElseIf MonthIndex = 6 Then
            Month = "Jun"
        ElseIf MonthIndex = 7 Then
            Month = "Jul"
        ElseIf MonthIndex = 8 Then
            Month = "Aug"
        ElseIf MonthIndex = 9 Then
            Month = "Sep"
        ElseIf MonthIndex = 10 Then
            Month = "Oct"
        ElseIf MonthIndex = 11 Then
            Month = "Nov"
        ElseIf MonthIndex = 12 Then
            Month = "Dec"
        End If

        Return Month
    End Function

    ''' <summary>
    ''' Splits a minute count into hours and minutes: 135 gives 135 \ 60 = 2 and 135 - 120 = 15, so
    ''' "2:15"; below 60 the hour is a fixed "00", so 7 gives "00:07".
    ''' </summary>
    Function ConvertMinuteToProperFormat(ByVal minute As Integer) As String
        Dim MinuteStr As String
        If minute >= 60 Then
            ' Hours are not padded here, so 60 gives "1:00" and 600 gives "10:00".
            MinuteStr = (minute \ 60) & ":" & Format(minute - (minute \ 60) * 60, "00")
        Else
            If minute < 10 Then
                MinuteStr = "00:" & "0" & minute.ToString
            Else
                MinuteStr = "00:" & minute.ToString
            End If
        End If

        Return MinuteStr
    End Function

End Class
End Namespace
