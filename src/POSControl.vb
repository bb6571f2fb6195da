Imports System.Globalization
Namespace Global.POSSQLServer
    Public Module POSControl
        Public Function FormatDate(ByVal d As Date) As String
            ' Gives a quoted SQL date literal. The invariant culture keeps the Gregorian year even
            ' under th-TH, so 16 Dec 2026 gives '2026-12-16'.
            Return "'" & d.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & "'"
        End Function
        Public Function FormatDateTime(ByVal d As Date) As String
            ' Gives the same literal with the time in 24-hour form: 1:05:09 PM becomes 13:05:09.
            Return "'" & d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'"
        End Function
    End Module
End Namespace
