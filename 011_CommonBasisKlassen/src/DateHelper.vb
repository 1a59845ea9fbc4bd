''' <summary>
''' Shared helpers that format the current time or an elapsed span as strings. GetDateAndTime and
''' GetTime put a leading space before the current culture's short date and long time. The other
''' three give hh:mm:ss, whose hour field ignores days, so a span of one day and two hours prints as
''' 02:00:00.
''' </summary>
Public Class DateHelper

    Public Shared Function GetDateAndTime() As String
        Return " " & Date.Now.ToLocalTime.ToShortDateString & " " & Date.Now.ToLocalTime.ToLongTimeString
    End Function

    Public Shared Function GetTime() As String
        Return " " & Date.Now.ToLocalTime.ToLongTimeString
    End Function

    Public Shared Function FormatTimeSpan(Timespan As TimeSpan) As String
        Return String.Format("{0}:{1}:{2}", Timespan.Hours.ToString.PadLeft(2, "0"c), Timespan.Minutes.ToString.PadLeft(2, "0"c), Timespan.Seconds.ToString.PadLeft(2, "0"c))
    End Function

    ''' <summary>
    ''' Gibt die seit _DateTimeBefore vergangene Zeit zurück
    ''' </summary>
    Public Shared Function GetFormattedTimeSpan(_DateTimeBefore As Date) As String
        Dim result As String = (Now - _DateTimeBefore).ToString("hh\:mm\:ss")
        Return result
    End Function

    ''' <summary>
    ''' Return: „08:20:51“
    ''' </summary>
    Public Shared Function GetFormattedTime() As String

        Return Now.TimeOfDay.ToString("hh\:mm\:ss")
    End Function

End Class
