' Tracks a daily shift schedule: which shift is current, when it began, when the next one starts,
' and an OnShiftChange event when a start time passes. Start times are kept in a list sorted by
' time of day. A lookup takes the last start at or before a given time, and wraps to the latest
' start for times before the earliest one. A one-shot timer runs the callback, which checks for a
' change under the table lock and then sets a new interval. The default constructor leaves the
' timer off until Set3Shifts runs.
Imports System.Timers


Public Class ShiftManager

  Public Class ShiftInfo

    Public StartTime As TimeSpan
    Public ShiftNum As Integer

    Public Sub New(StartTime As TimeSpan, ShiftNum As Integer)
      Me.StartTime = StartTime
      Me.ShiftNum = ShiftNum
    End Sub

  End Class

  Public Delegate Sub OnShiftChangeDelegate(ShiftMgr As ShiftManager)
  Public Event OnShiftChange As OnShiftChangeDelegate
  ''' <summary>
  ''' Kept sorted ascending by StartTime, and also used as the lock object for table rebuilds and
  ''' shift checks.
  ''' </summary>
  Protected mShiftInfoTable As List(Of ShiftInfo) = New List(Of ShiftInfo)

  Protected mCurrentStartShiftDateTime As Date
  Protected mCurrentShiftNum As Integer
  Protected mNextStartShiftDateTime As Date

  Protected mShiftCheckTimer As System.Timers.Timer = New System.Timers.Timer()

  Public Sub New()
    mShiftCheckTimer.AutoReset = False
    mShiftCheckTimer.Enabled = False
    AddHandler mShiftCheckTimer.Elapsed, AddressOf ShiftMgrTimerCallback
  End Sub

  Public Sub New(StartTime1st As TimeSpan, StartTime2nd As TimeSpan, StartTime3rd As TimeSpan)
    Me.New()
    Set3Shifts(StartTime1st, StartTime2nd, StartTime3rd)
  End Sub

  Public ReadOnly Property NumberOfShifts As Integer
    Get
      Return mShiftInfoTable.Count
    End Get
  End Property

  Public ReadOnly Property CurrentStartShiftDateTime As Date
    Get
      Return mCurrentStartShiftDateTime
    End Get
  End Property

  Public ReadOnly Property NextStartShiftDateTime As Date
    Get
      Return mNextStartShiftDateTime
    End Get
  End Property

  Public ReadOnly Property CurrentShiftNum As Integer
    Get
      Return mCurrentShiftNum
    End Get
  End Property

  Public Sub Set3Shifts(StartTime1st As TimeSpan, StartTime2nd As TimeSpan, StartTime3rd As TimeSpan)
    mShiftCheckTimer.Enabled = False
    ' Monitor locks are re-entrant, so the nested SyncLock in AddShift on this same thread does
    ' not block.
    SyncLock mShiftInfoTable
      ClearShifts()
      AddShift(StartTime1st, 1)
      AddShift(StartTime2nd, 2)
      AddShift(StartTime3rd, 3)
      UpdateCurrentAndNextShiftTimes()
    End SyncLock
    mShiftCheckTimer.Enabled = True
  End Sub

  Public Sub GetCurrentStartShiftDateTimeAndShift(AtDateTime As Date, ByRef StartShiftDateTime As Date, ByRef ShiftNum As Integer)
    Dim Index = GetShiftInfoIndex(AtDateTime)
    Dim DayOffset = 0
    ' A start later in the day than AtDateTime means the shift began yesterday. With starts at
    ' 06:00, 14:00 and 22:00, at 03:00 the index wraps to 22:00, which gives the previous day's
    ' 22:00.
    If (mShiftInfoTable(Index).StartTime > AtDateTime.TimeOfDay) Then
      DayOffset = -1
    End If
    StartShiftDateTime = AtDateTime.Date.AddDays(DayOffset).Add(mShiftInfoTable(Index).StartTime)
    ShiftNum = mShiftInfoTable(Index).ShiftNum
  End Sub

  Public Sub GetNextStartShiftDateTimeAndShift(AtDateTime As Date, ByRef StartShiftDateTime As Date, ByRef ShiftNum As Integer)
    Dim Index = GetShiftInfoIndex(AtDateTime)
    ' Wraps the last shift to the first. At 23:00, index 2 becomes 0, and because 06:00 is earlier
    ' than 23:00 the offset below moves it to tomorrow.
    Index = (Index + 1) Mod mShiftInfoTable.Count
    Dim DayOffset = 0
    If (mShiftInfoTable(Index).StartTime < AtDateTime.TimeOfDay) Then
      DayOffset = 1
    End If
    StartShiftDateTime = AtDateTime.Date.AddDays(DayOffset).Add(mShiftInfoTable(Index).StartTime)
    ShiftNum = mShiftInfoTable(Index).ShiftNum
  End Sub

  Public Function GetShiftInfoIndex(AtDateTime As Date) As Integer
    Dim TimeOfDay As TimeSpan = AtDateTime.TimeOfDay
    ' Scans from the latest start downward; if no start is at or before the time, Index ends at -1
    ' and wraps to the last entry. On an empty table it returns -1, so callers need at least one
    ' shift.
    Dim Index As Integer = mShiftInfoTable.Count - 1
    While Index >= 0
      If (TimeOfDay >= mShiftInfoTable(Index).StartTime) Then
        Exit While
      End If
      Index -= 1
    End While
    If (Index < 0) Then
      Index += mShiftInfoTable.Count
    End If
    Return Index
  End Function

  Protected Sub ClearShifts()
    mShiftInfoTable.Clear()
  End Sub

  Protected Sub AddShift(StartTime As TimeSpan, ShiftNum As Integer)
    SyncLock mShiftInfoTable
      Dim Index As Integer
      ' Inserts before the first strictly later start, so duplicates are kept and equal start
      ' times stay in insertion order.
      For Index = 0 To mShiftInfoTable.Count - 1 Step 1
        If (StartTime < mShiftInfoTable(Index).StartTime) Then
          Exit For
        End If
      Next Index
      mShiftInfoTable.Insert(Index, New ShiftInfo(StartTime, ShiftNum))
    End SyncLock
  End Sub

  Protected Sub CheckForShiftChange()
    SyncLock mShiftInfoTable
      If (Date.Now >= mNextStartShiftDateTime) Then
        UpdateCurrentAndNextShiftTimes()
        RaiseEvent OnShiftChange(Me)
      End If
    End SyncLock
  End Sub

  Protected Sub UpdateCurrentAndNextShiftTimes()
    Dim nw = Date.Now()
    GetCurrentStartShiftDateTimeAndShift(nw, mCurrentStartShiftDateTime, mCurrentShiftNum)
    ' The literal 0 is passed ByRef, so the next shift number goes to a temporary and is
    ' discarded.
    GetNextStartShiftDateTimeAndShift(nw, mNextStartShiftDateTime, 0)
  End Sub

  Private Sub ShiftMgrTimerCallback(ByVal Source As Object, ByVal e As ElapsedEventArgs)
    ' These statics are shared by every call on this instance, and the flag makes an overlapping
    ' callback return at once instead of running a second check.
    Static sRunLockObj As Object = New Object()
    Static sRunLock As Boolean = False
    SyncLock sRunLockObj
      If (Not sRunLock) Then
        sRunLock = True
      Else
        Exit Sub
      End If
    End SyncLock
    Try
      CheckForShiftChange()
      ' Duration gives the absolute value, so a start already passed still yields a positive
      ' delay; five minutes away gives a 10000 ms poll. Setting Interval on this stopped one-shot
      ' timer starts its next run.
      Dim Delay As TimeSpan = (mNextStartShiftDateTime - Date.Now).Duration()
      ' Within 10 s of the next start, wait the remaining time (at least 1 ms: a timer of 0 ms
      ' throws, and the check then never runs again). Within 10 minutes, poll
      ' every 10 s. Otherwise poll every 10 minutes.
      If (Delay.TotalMilliseconds <= 10000) Then
        mShiftCheckTimer.Interval = Math.Max(1, CInt(Delay.TotalMilliseconds))
      Else
        If (Delay.TotalMilliseconds <= 600000) Then
          mShiftCheckTimer.Interval = 10000
        Else
          mShiftCheckTimer.Interval = 600000
        End If
      End If
    Finally
      sRunLock = False
    End Try
  End Sub

End Class
