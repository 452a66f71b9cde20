' Issues sequential tag identifiers that restart their serial count at each shift. The last shift
' start, shift number and serial live in fields loaded from App.Configuration at construction.
' PeekNextTag and GetNextTag both go through GetNextTagId, which has Build compute the next values
' into locals. Only GetNextTag copies those values back to the fields and saves the configuration.
' A peek therefore returns the same tag a following GetNextTag would return, unless a shift
' boundary passes in between.
Imports RenleTro.CabineTRACK.AWC

Public Class TagManager
	Protected mShiftMgr As ShiftManager
	Protected mFilterValue As AWC96.FilterValues
	Protected mProcCode As AWC96.ProcessCodes
	Protected mItemNumber As String
	Protected mMfrCode As Byte
	Protected mPlantCode As Byte
	Protected mStationId As Byte
	Protected mLastStartShiftDateTime As Date
	Protected mLastShiftNum As Integer
	Protected mLastSerialNumber As UShort

	Sub New(ShiftMgr As ShiftManager)
		mShiftMgr = ShiftMgr
		mFilterValue = App.Configuration.DefaultFilterValue
		mProcCode = 74
		mItemNumber = "89446-A9160"
		mMfrCode = App.Configuration.DefaultManufacturer
		mPlantCode = App.Configuration.DefaultPlant
		mStationId = App.Configuration.DefaultStationID
		mLastStartShiftDateTime = App.Configuration.LastStartShiftUpdate
		mLastShiftNum = App.Configuration.LastShiftNum
		mLastSerialNumber = App.Configuration.LastTagSerialNumber
	End Sub

	Public Property ItemNumber As String
		Get
			Return mItemNumber
		End Get
		Set(value As String)
			mItemNumber = value
		End Set
	End Property

	Public Property ProcessCode As Byte
		Get
			Return CByte(mProcCode)
		End Get
		Set(value As Byte)
			mProcCode = CType(value, AWC96.ProcessCodes)
		End Set
	End Property

	''' <summary>
	''' True once the last committed serial equals 65535; the next tag still succeeds if a new shift
	''' has started, because Build resets the serial before checking.
	''' </summary>
	Public ReadOnly Property SerialNumberLimitReached As Boolean
		Get
			Return (mLastSerialNumber = UShort.MaxValue)
		End Get
	End Property

	Public Function PeekNextTag() As AWC96
		Return GetNextTagId(False)
	End Function

	Public Function GetNextTag() As AWC96
		Return GetNextTagId(True)
	End Function

	''' <summary>
	''' Build fills the ByRef locals, so fields and configuration change only when Advance is true
	''' and a tag came back.
	''' </summary>
	Protected Function GetNextTagId(Advance As Boolean) As AWC96
		Dim curStartShiftDateTime As Date = mLastStartShiftDateTime
		Dim curShiftNum As Integer = mLastShiftNum
		Dim curSerialNumber As UShort = mLastSerialNumber
		Dim newTag As AWC96 = Build(curStartShiftDateTime, curShiftNum, curSerialNumber)
		If Advance Then
			If newTag IsNot Nothing Then
				mLastStartShiftDateTime = curStartShiftDateTime
				App.Configuration.LastStartShiftUpdate = mLastStartShiftDateTime
				mLastShiftNum = curShiftNum
				App.Configuration.LastShiftNum = mLastShiftNum
				mLastSerialNumber = curSerialNumber
				App.Configuration.LastTagSerialNumber = mLastSerialNumber
				' Saving after every advance lets a restart resume from the stored serial instead
				' of reissuing one.
				App.Configuration.Save()
			End If
		End If
		Return newTag
	End Function

	Protected Function Build(ByRef CurStartShiftDateTime As Date, ByRef CurShiftNum As Integer, ByRef CurSerialNumber As UShort) As AWC96
		Dim curDateTime As Date = Date.Now

		CurStartShiftDateTime = mLastStartShiftDateTime
		CurShiftNum = mLastShiftNum
		CurSerialNumber = mLastSerialNumber

		If IsPastCurrentShift(curDateTime, CurStartShiftDateTime) Then
			mShiftMgr.GetCurrentStartShiftDateTimeAndShift(curDateTime, CurStartShiftDateTime, CurShiftNum)
			' Reset to 0 so the increment below gives the first tag of a new shift serial 1.
			CurSerialNumber = 0
		End If

		' Checked before the increment: a stored 65534 yields 65535, while a stored 65535 throws
		' here instead of overflowing the UShort.
		If CurSerialNumber = UShort.MaxValue Then
			Throw New ArgumentOutOfRangeException("Serial number has already reached its highest possible value (262,143).")
		End If

		CurSerialNumber += 1
		Return AWC96.CreateTag(mFilterValue, mProcCode, mItemNumber, mMfrCode, mPlantCode, mStationId, CurStartShiftDateTime.ToOADate(), CByte(CurShiftNum), CurSerialNumber)
	End Function

	Protected Function IsPastCurrentShift(CheckDateTime As Date, CurStartShiftDateTime As Date) As Boolean
		Dim startOfShift As Date
		' The shift number is not needed here, so a literal is passed for it.
		mShiftMgr.GetCurrentStartShiftDateTimeAndShift(CheckDateTime, startOfShift, 0)
		If startOfShift < CurStartShiftDateTime Then
			Dim shiftHrs As Date = Date.MinValue
			mShiftMgr.GetCurrentStartShiftDateTimeAndShift(CheckDateTime, shiftHrs, 0)
			Throw New ArgumentOutOfRangeException(String.Format("Calculated shift start ( {0} ) is less than last start of shift ( {1} ). Shift hours may have been adjusted so that one or more shifts overlap. Current shift hours is: {2}", startOfShift, CurStartShiftDateTime, shiftHrs))
		End If
		' An equal start means the same shift, so only a strictly later start counts as a new
		' shift.
		Return (startOfShift > CurStartShiftDateTime)
	End Function

End Class
