''' <summary>
''' Timing and date helpers: a pause that busy-waits on a Stopwatch, and a pair of functions that
''' write a Date as a 14-digit yyyyMMddHHmmss string and parse that layout back. SYSTEMTIME only
''' declares eight 16-bit date and time fields.
''' </summary>
Public Module TimeModule
    'SystemTime
    Public Structure SYSTEMTIME
        Dim wYear As Int16
        Dim wMonth As Int16
        Dim wDayOfWeek As Int16
        Dim wDay As Int16
        Dim wHour As Int16
        Dim wMinute As Int16
        Dim wSecond As Int16
        Dim wMilliseconds As Int16
    End Structure
    Public Sub msPause(ByVal milliseconds As Int32)
        If (milliseconds > 0) Then
            DoubleMsPause(milliseconds)
        End If
    End Sub
    Public Sub DoubleMsPause(ByVal milliseconds As Double)
        If (milliseconds > 0) Then
            ' Milliseconds become Stopwatch ticks, so at a Frequency of 10,000,000, 5 ms is 50,000
            ' ticks; the loop spins without yielding the thread.
            Dim tks As Double = Math.Round(milliseconds / 1000 * Stopwatch.Frequency)
            Dim sw As New Stopwatch()
            sw.Start()
            Do
            Loop Until sw.ElapsedTicks >= tks
        End If
    End Sub
    Public Function DataFormattata(ByVal data As Date) As String
        DataFormattata = Format(data, "yyyyMMddHHmmss")
        Exit Function
    End Function
    Public Function GetDateFromSwedishString(ByVal stringa As String) As Date
        GetDateFromSwedishString = New Date()
        Try
            ' Fields are read at fixed offsets; a short string, non-digits or an invalid date fall
            ' into the empty Catch, which leaves the default Date.
            Dim annum As Int32 = stringa.Substring(0, 4)
            Dim mese As Int32 = stringa.Substring(4, 2)
            Dim giorno As Int32 = stringa.Substring(6, 2)
            Dim ora As Int32 = stringa.Substring(8, 2)
            Dim minuti As Int32 = stringa.Substring(10, 2)
            Dim secondi As Int32 = stringa.Substring(12, 2)
            GetDateFromSwedishString = New Date(annum, mese, giorno, ora, minuti, secondi)
        Catch ex As Exception

        End Try
    End Function
End Module
