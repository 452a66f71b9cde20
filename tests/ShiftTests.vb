''' <summary>
''' Shifts and the tag serials they number.
''' </summary>
Public Class ShiftTests

    ''' <summary>
    ''' Positions give the shift numbers: 06:00 is shift 1, 14:00 shift 2, 22:00 shift 3.
    ''' </summary>
    Private Shared ReadOnly Starts As TimeSpan() = {New TimeSpan(6, 0, 0), New TimeSpan(14, 0, 0), New TimeSpan(22, 0, 0)}

    <Fact>
    Public Sub CurrentAndNextShiftFollowTheStartTimesAcrossMidnight()
        Dim shifts As New ShiftManager(Starts(0), Starts(1), Starts(2))
        Dim start As Date, number As Integer
        ' 3 AM is before the day's first start, so it belongs to shift 3, begun at 22:00 the day
        ' before.
        shifts.GetCurrentStartShiftDateTimeAndShift(#12/16/2026 3:00:00 AM#, start, number)
        Assert.Equal((#12/15/2026 10:00:00 PM#, 3), (start, number))
        shifts.GetCurrentStartShiftDateTimeAndShift(#12/16/2026 2:00:00 PM#, start, number)
        ' A time exactly at a start belongs to the shift starting then.
        Assert.Equal((#12/16/2026 2:00:00 PM#, 2), (start, number))
        shifts.GetNextStartShiftDateTimeAndShift(#12/16/2026 11:00:00 PM#, start, number)
        ' After the last start of the day, the next shift is shift 1 at 06:00 the following day.
        Assert.Equal((#12/17/2026 6:00:00 AM#, 1), (start, number))
        shifts.GetNextStartShiftDateTimeAndShift(#12/16/2026 7:00:00 AM#, start, number)
        Assert.Equal((#12/16/2026 2:00:00 PM#, 2), (start, number))
        ' Starts given out of order are kept in time order with the numbers they came with.
        Call New ShiftManager(Starts(2), Starts(0), Starts(1)).GetCurrentStartShiftDateTimeAndShift(#12/16/2026 3:00:00 AM#, start, number)
        ' With 22:00 passed first it keeps number 1, so 3 AM now reports shift 1 from 22:00 the
        ' day before.
        Assert.Equal((#12/15/2026 10:00:00 PM#, 1), (start, number))
    End Sub

    <Fact>
    Public Sub MainWindowShowsTheShiftAndTheChangeWhenItComes()
        ' Shift 1 starts 4 s from now and the others 8 and 16 hours later, wrapped past midnight,
        ' so shift 3 began 8 hours ago and runs when the window opens.
        Dim soon As TimeSpan = Date.Now.AddSeconds(4).TimeOfDay
        Dim later = Function(hours As Integer) TimeSpan.FromTicks((soon.Ticks + TimeSpan.TicksPerHour * hours) Mod TimeSpan.TicksPerDay)
        App.Configuration.Shift1Start = soon
        App.Configuration.Shift2Start = later(8)
        App.Configuration.Shift3Start = later(16)
        Dim main As frmMain = OpenMain()
        Try
            ' The next change is at soon, on tomorrow's date if soon's time of day has already
            ' passed.
            Assert.StartsWith("Shift 3 - Next Change: " & Date.Today.Add(soon).AddDays(If(Date.Now.TimeOfDay > soon, 1, 0)).ToString(), main.lblCurrentShift.Text)
            Assert.True(WaitFor(Function() main.lblCurrentShift.Text.StartsWith("Shift 1 - Next Change: "), 20))
        Finally
            CloseMain(main)
            ' Restores the shared start times so later tests see 06:00, 14:00 and 22:00 again.
            App.Configuration.Shift1Start = Starts(0)
            App.Configuration.Shift2Start = Starts(1)
            App.Configuration.Shift3Start = Starts(2)
        End Try
    End Sub

    <Fact>
    Public Sub TagSerialsCountUpStartAgainInANewShiftAndSurviveARestart()
        Dim shifts As New ShiftManager(Starts(0), Starts(1), Starts(2))
        Dim shiftStart As Date
        ' The shift number is passed as a literal and thrown away; CurrentShiftNum is read after
        ' the call instead.
        shifts.GetCurrentStartShiftDateTimeAndShift(Date.Now, shiftStart, 0)
        App.Configuration.LastStartShiftUpdate = shiftStart
        App.Configuration.LastShiftNum = shifts.CurrentShiftNum
        App.Configuration.LastTagSerialNumber = 41
        Dim tags As New TagManager(shifts) With {.ItemNumber = "89446-A9160"}
        ' Peek returns 42 without taking it, since the following GetNextTag returns 42 too.
        Assert.Equal(42US, tags.PeekNextTag().SerialNumber)
        Assert.Equal(42US, tags.GetNextTag().SerialNumber)
        Dim tag = tags.GetNextTag()
        Assert.Equal((43US, "89446-A9160", CByte(shifts.CurrentShiftNum)), (tag.SerialNumber, tag.ItemNumber, tag.Shift))

        ' The program started again reads what the last tag saved.
        Dim saved As New AppConfiguration(Path.Combine(ELDENIA.AppDir, "CabineTRACK.settings"))
        ' A fresh configuration read from the settings file already holds 43, so each issued tag
        ' is saved at once.
        Assert.Equal((43US, shiftStart), (saved.LastTagSerialNumber, saved.LastStartShiftUpdate))

        ' A saved shift start a day earlier means a new shift: the serial starts again at 1 and
        ' the saved start moves to the current shift's.
        App.Configuration.LastStartShiftUpdate = shiftStart.AddDays(-1)
        Assert.Equal(1US, New TagManager(shifts).GetNextTag().SerialNumber)
        Assert.Equal(shiftStart, App.Configuration.LastStartShiftUpdate)

        ' A saved start later than the current shift's means the hours overlap; the last serial
        ' of a shift is not passed.
        App.Configuration.LastStartShiftUpdate = shiftStart.AddDays(1)
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() Call New TagManager(shifts).GetNextTag())
        App.Configuration.LastStartShiftUpdate = shiftStart
        ' At UShort.MaxValue the limit is reported and no further serial is issued.
        App.Configuration.LastTagSerialNumber = UShort.MaxValue
        Assert.True(New TagManager(shifts).SerialNumberLimitReached)
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() Call New TagManager(shifts).GetNextTag())
        ' Serial 0 is left behind so the next tag issued would be serial 1.
        App.Configuration.LastTagSerialNumber = 0
    End Sub

End Class
