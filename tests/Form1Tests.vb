Imports Project1
Imports Xunit

''' <summary>
''' Checks the picker's shown text and the form's week number against hand-worked Sunday-to-Saturday
''' week counts.
''' </summary>
Public Class Form1Tests
    ' Sunday-to-Saturday weeks, week 1 ending on the year's first Saturday.
    Private Shared Function ExpectedText(ByVal d As Date) As String
        ' For 15 January 2025, in a year that starts on a Wednesday, this gives (14 + 3) \ 7 + 1 =
        ' 3.
        Dim week As Integer = (d.DayOfYear - 1 + New Date(d.Year, 1, 1).DayOfWeek) \ 7 + 1
        Return d.ToString("dd yy ") & week.ToString("00")
    End Function

    <Fact>
    Public Sub OpeningShowsTodayWithItsWeek()
        Using form As New Form1()
            form.Show()
            Assert.Equal(ExpectedText(Today), form.DTPicker1.Text)
        End Using
    End Sub

    <Fact>
    Public Sub PickingADateShowsItsWeekInTwoDigits()
        Using form As New Form1()
            form.Show()
            form.DTPicker1.Value = New Date(2025, 1, 15)
            Assert.Equal("15 25 03", form.DTPicker1.Text)
        End Using
    End Sub

    ''' <summary>
    ''' 2022 opens on a Saturday, so its week 1 is one day long; 31 December 2025 gives (364 + 3) \
    ''' 7 + 1 = 53.
    ''' </summary>
    <Theory>
    <InlineData(2025, 1, 4, 1)>
    <InlineData(2025, 1, 5, 2)>
    <InlineData(2025, 1, 31, 5)>
    <InlineData(2025, 2, 1, 5)>
    <InlineData(2025, 2, 2, 6)>
    <InlineData(2022, 1, 1, 1)>
    <InlineData(2022, 1, 2, 2)>
    <InlineData(2025, 12, 31, 53)>
    Public Sub WeekNumberCountsSundayToSaturdayWeeks(ByVal y As Integer, ByVal m As Integer, ByVal d As Integer, ByVal week As Short)
        Using form As New Form1()
            Assert.Equal(week, form.WeekNumber(New Date(y, m, d)))
        End Using
    End Sub

    <Fact>
    Public Sub WeekNumberDoesNotDependOnADayFirstCulture()
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' en-GB puts the day before the month; for 15 December 2026 the rule gives (348 + 4) \ 7 +
        ' 1 = 51.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-GB")
        Try
            Using form As New Form1()
                Assert.Equal(CShort(51), form.WeekNumber(New Date(2026, 12, 15)))
            End Using
        Finally
            ' The culture is restored in Finally so later tests on this thread keep their own
            ' culture even when the assertion fails.
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub
End Class
