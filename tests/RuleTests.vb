''' <summary>
''' The time-slot bitmap rules (four 15-minute ranges an hour, as the page uses them) and the
''' reference number format.
''' </summary>
<TestFixture>
Public Class RuleTests
    ''' <summary>
    ''' Reads a day's hex bitmap at four bits an hour and checks the span against 15-minute ranges.
    ''' </summary>
    Private Shared Function Free(ByVal timeSlot As String, ByVal hour As Integer, ByVal minute As Integer, ByVal duration As Integer) As Boolean
        Return CompareTimeSlotForAvailability(ConvertTimeSlotToBitArray(timeSlot, 4), hour, minute, duration, 4, 15)
    End Function

    Private Shared Function Mark(ByVal timeSlot As String, ByVal hour As Integer, ByVal minute As Integer, ByVal duration As Integer) As String
        Return ConvertBitArrayToTimeSlot(SetOccupiedTimeSlot(ConvertTimeSlotToBitArray(timeSlot, 4), hour, minute, duration, 4, 15))
    End Function

    <Test>
    Public Sub SpanIsFreeOnlyWhenNoRangeOfItIsTaken()
        ' Hex digit 11 is F, so all of 11:00 to 12:00 is taken.
        Dim elevenToNoon As String = "00000000000F000000000000"
        Assert.That(Free("0", 11, 0, 60), [Is].True)
        ' Spans that overlap any taken quarter are refused. Spans that end at 11:00 or start at
        ' 12:00 only touch it and are free.
        Assert.That(Free(elevenToNoon, 11, 30, 60), [Is].False)
        Assert.That(Free(elevenToNoon, 10, 15, 60), [Is].False)
        Assert.That(Free(elevenToNoon, 10, 0, 60), [Is].True)
        Assert.That(Free(elevenToNoon, 12, 0, 60), [Is].True)
        ' A partial last range counts: 50 minutes from 11:00 reach into 11:45.
        Assert.That(Free("000000000001000000000000", 11, 0, 50), [Is].False)
    End Sub

    <Test>
    Public Sub SpanPastMidnightWrapsToTheStartOfTheDay()
        ' The first bit of the day is 00:00 to 00:15. A span from 23:30 reaches into it, while one
        ' from 23:00 ends at midnight.
        Dim firstQuarterTaken As String = "800000000000000000000000"
        Assert.That(Free(firstQuarterTaken, 23, 30, 60), [Is].False)
        Assert.That(Free(firstQuarterTaken, 23, 0, 60), [Is].True)
        ' 23:30 and 23:45 give 3 (0011) in the last digit, and 00:00 and 00:15 give C (1100) in
        ' the first.
        Assert.That(Mark("0", 23, 30, 60), [Is].EqualTo("C00000000000000000000003"))
    End Sub

    <Test>
    Public Sub MarkingSetsTheSpanAndKeepsWhatWasTaken()
        Assert.That(Mark("0", 11, 0, 60), [Is].EqualTo("00000000000F000000000000"))
        ' 11:15 and 11:30 give 6 (0110), next to the 08:00 F that is kept.
        Assert.That(Mark("00000000F000000000000000", 11, 15, 30), [Is].EqualTo("00000000F006000000000000"))
        Assert.That(Mark("0", 11, 0, 50), [Is].EqualTo("00000000000F000000000000"))
        ' 50 minutes round up to four ranges, so they mark the same as 60.
        Assert.That(GetNoOfBitInBitArray(50, 15), [Is].EqualTo(4))
    End Sub

    <Test>
    Public Sub HexAndBitsConvertBothWaysOverTheWholeDay()
        ' 24 digits of four bits make 96 quarter-hours. The first bit of each digit is its
        ' highest, so digit 1 (0001) at position 1 sets bit 7 and not bit 6.
        Dim day As BitArray = ConvertTimeSlotToBitArray("0123456789ABCDEF01234567", 4)
        Assert.That(day.Length, [Is].EqualTo(96))
        Assert.That(day(7), [Is].True)
        Assert.That(day(6), [Is].False)
        Assert.That(ConvertBitArrayToTimeSlot(day), [Is].EqualTo("0123456789ABCDEF01234567"))
        ' A short string fills the end of the day.
        Assert.That(ConvertBitArrayToTimeSlot(ConvertTimeSlotToBitArray("F", 4)), [Is].EqualTo("00000000000000000000000F"))
    End Sub

    <Test>
    Public Sub ReferenceIsMonthYearAndAtLeastFourDigits()
        ' The month is padded to two digits, then comes the year, then the number padded to four
        ' digits. A longer number is kept whole.
        Assert.That(GetReserveReference(2026, 3, "7"), [Is].EqualTo("0320260007"))
        Assert.That(GetReserveReference(2026, 12, "12345"), [Is].EqualTo("12202612345"))
    End Sub
End Class
