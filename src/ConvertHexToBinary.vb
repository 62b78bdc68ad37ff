Module ConvertHexToBinary
    ''' <summary>
    ''' Returns True only when every range from the start through the duration has a clear bit,
    ''' since a set bit means taken. A zero duration checks nothing and returns True.
    ''' </summary>
    Public Function CompareTimeSlotForAvailability(ByVal bitSlot As BitArray, ByVal reserveHour As Integer, ByVal reserveMinute As Integer, ByVal durationTime As Integer, ByVal rangePerHour As Integer, ByVal noMinutePerRange As Integer) As Boolean
        Dim rangePerDay, timePosition, lastTimePosition, timeSlot As Integer
        Dim isOccupied As Boolean
        ' "/" gives a Double that is rounded into the Integer, halves to even. With 6 ranges of 10
        ' minutes, 9:30 gives 54 + 3 = 57, and 60 minutes stops before 63. A partial last range
        ' counts whole, so 45 minutes stops before 62.
        timeSlot = GetTimePositionInBitArray(reserveHour, reserveMinute, rangePerHour, noMinutePerRange)
        ' Positions past the last range of the day wrap round to its start through Mod.
        lastTimePosition = timeSlot + GetNoOfBitInBitArray(durationTime, noMinutePerRange)
        'Number of time range perDay * 6 range per hour
        rangePerDay = 24 * rangePerHour
        isOccupied = False
        'Check on each time range inside our reserve
        For timePosition = timeSlot To lastTimePosition - 1
            'Point to the current time range
            If bitSlot.Get(timePosition Mod rangePerDay) = True Then
                'The time range is already taken
                isOccupied = True
                Exit For
            End If

        Next
        If Not isOccupied Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Sets bits in the array passed in and returns that same array, so the caller's array is
    ''' changed too.
    ''' </summary>
    Public Function SetOccupiedTimeSlot(ByVal bitSlot As BitArray, ByVal reserveHour As Integer, ByVal reserveMinute As Integer, ByVal durationTime As Integer, ByVal rangePerHour As Integer, ByVal noMinutePerRange As Integer) As BitArray
        Dim timeSlot, rangePerDay, lastTimePosition, timePosition As Integer
        timeSlot = GetTimePositionInBitArray(reserveHour, reserveMinute, rangePerHour, noMinutePerRange)
        lastTimePosition = timeSlot + GetNoOfBitInBitArray(durationTime, noMinutePerRange)
        'Number of time range perDay * 6 range per hour
        rangePerDay = 24 * rangePerHour
        'Check on each time range inside our reserve
        For timePosition = timeSlot To lastTimePosition - 1
            'Point to the current time range 
            bitSlot.Set(timePosition Mod rangePerDay, True)
        Next
        Return bitSlot

    End Function
    ''' <summary>
    ''' Each hex digit becomes 4 bits, most significant first, placed at the end of a 24 *
    ''' noRangePerHour array. Missing leading bits stay clear. A string longer than the array makes
    ''' the start index negative and Set throws.
    ''' </summary>
    Public Function ConvertTimeSlotToBitArray(ByVal timeSlot As String, ByVal noRangePerHour As Integer) As BitArray
        Dim iLen, iCounter, iHex, iTimePosStart As Integer
        Dim sTimeSlot As String = ""
        Dim sTemp As String = ""
        iLen = Len(timeSlot)
        'Convert from Hex to Binary =================================================
        For iCounter = 0 To iLen - 1
            ' A character that is not a hex digit fails this conversion.
            iHex = CType("&H" & timeSlot.Chars(iCounter), Int32)
            sTimeSlot = Convert.ToString(iHex, 2)
            'Make sure that all 4 digit
            While Len(sTimeSlot) < 4
                sTimeSlot = "0" & sTimeSlot
            End While
            sTemp = sTemp & sTimeSlot
        Next
        'End ========================================================================

        'Convert that to bit array
        iLen = Len(sTemp)
        'init an empty slot ===========================================
        Dim bitSlot As New BitArray(24 * noRangePerHour, False)
        'End==============================================================
        For iCounter = bitSlot.Length - iLen To bitSlot.Length - 1
            If sTemp.Chars(iTimePosStart) = "1" Then
                bitSlot.Set(iCounter, True)
            End If
            iTimePosStart += 1
        Next
        Return bitSlot
    End Function
    ''' <summary>
    ''' Packs bits from index 0 in groups of 4, first bit most significant. This reverses
    ''' ConvertTimeSlotToBitArray when the length is a multiple of 4, so 144 bits give 36 digits.
    ''' </summary>
    Public Function ConvertBitArrayToTimeSlot(ByVal bitSlot As BitArray) As String
        Dim sBit As String = ""
        Dim sHex As String = ""
        Dim iCounter, iBinary As Integer
        'Iterate through the bit array
        For iCounter = 0 To bitSlot.Length - 1
            If ((iCounter Mod 4 = 0) And (iCounter > 0)) Then
                'Store the Hex of each group of 4 bits
                iBinary = Convert.ToInt32(sBit, 2)
                sHex &= Hex(iBinary)
                sBit = ""
            End If
            If (bitSlot.Get(iCounter) = True) Then
                sBit &= "1"
            Else
                sBit &= "0"
            End If
        Next
        ' The last group is written only here, because the loop writes a group only when the next
        ' one starts.
        iBinary = Convert.ToInt32(sBit, 2)
        sHex &= Hex(iBinary)
        sBit = ""
        Return sHex
    End Function
    Public Function GetTimePositionInBitArray(ByVal reserveHour As Integer, ByVal reserveMinute As Integer, ByVal rangePerHour As Integer, ByVal noMinutePerRange As Integer) As Integer
        Return reserveHour * rangePerHour + reserveMinute / noMinutePerRange

    End Function
    Public Function GetNoOfBitInBitArray(ByVal durationTime As Integer, ByVal noMinutePerRange As Integer) As Integer
        ' A partial last range counts whole, so 25 minutes at 10 per range gives 3.
        Return Math.Ceiling(durationTime / noMinutePerRange)

    End Function

End Module
