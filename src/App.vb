Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports RenleTro.CabineTRACK.AWC

''' <summary>
''' The program's settings, read at start from the plain file CabineTRACK.settings beside the
''' program (one Name=Value line each) and written back by Save.
''' </summary>
Public NotInheritable Class App

    ''' <summary>
    ''' The instance is made once, when App is first used, so the file is read only then. Later
    ''' changes to the file are not seen, and property changes reach the file only through Save.
    ''' </summary>
    Public Shared ReadOnly Property Configuration As New AppConfiguration(Path.Combine(ELDENIA.AppDir, "CabineTRACK.settings"))

End Class

Public Class AppConfiguration

    ''' <summary>
    ''' Save writes to the same path the constructor was given, and can create the file if it did
    ''' not exist at start.
    ''' </summary>
    Private ReadOnly _path As String

    ''' <summary>
    ''' The constructor fills each public property from the line whose name matches it exactly, case
    ''' included, and Save writes it back, so a new property is read and saved the same way.
    ''' </summary>
    Public Property StartupMode As Integer
    Public Property PrinterConfig As String
    Public Property SavedItemsPath As String
    Public Property LabelTemplatePath As String
    Public Property RFIDReaderPort As String
    Public Property RFIDReadPower As Double
    Public Property RFIDRegion As Integer
    Public Property Printer_FTDI As String
    Public Property VelocityAlarmThreshold As Integer
    Public Property DefaultFilter As Integer
    Public Property DefaultFilterValue As AWC96.FilterValues
    Public Property DefaultManufacturer As Byte
    Public Property DefaultPlant As Byte
    Public Property DefaultStationID As Byte
    Public Property LastStartShiftUpdate As Date
    Public Property LastShiftNum As Integer
    Public Property LastTagSerialNumber As UShort
    Public Property SettingsPassword As String
    Public Property Shift1Start As TimeSpan
    Public Property Shift2Start As TimeSpan
    Public Property Shift3Start As TimeSpan
    Public Property AwcDefaultNumberOfAreas As Integer
    Public Property AwcDefaultNumberOfRows As Integer
    Public Property AwcDefaultNumberOfColumns As Integer
    Public Property ActivityTimeout As Integer
    Public Property LabelZoneType As Integer
    Public Property LabelZoneCount As Integer
    Public Property DefaultTargetMin As Integer
    Public Property StartTime As TimeSpan
    Public Property EndTime As TimeSpan
    Public Property ReceivedTime As TimeSpan
    Public Property SMTPServerName As String
    Public Property SQLConnectionString As String
    Public Property EmailFromAddress As String
    Public Property EmailToAddress As String
    Public Property EmailNotificationsEnabled As Boolean

    Public Sub New(Path As String)
        _path = Path
        ' With no file, every setting keeps its type's default value, such as 0, Nothing or
        ' TimeSpan.Zero.
        If Not File.Exists(Path) Then Return
        For Each line As String In File.ReadAllLines(Path)
            Dim split As Integer = line.IndexOf("="c)
            ' Only the first = splits the line, so the value may contain more. Lines with no =,
            ' with = first, or starting with # are skipped. A # after leading spaces is not
            ' skipped.
            If split < 1 OrElse line.StartsWith("#") Then Continue For
            ' Names with no matching property are ignored, and a name given twice takes its last
            ' value.
            Dim prop As PropertyInfo = GetType(AppConfiguration).GetProperty(line.Substring(0, split).Trim())
            If prop IsNot Nothing Then
                ' The converter works in the invariant culture, so "RFIDReadPower = 27.5" sets
                ' 27.5 on any locale. A value it can't read throws out of the constructor.
                prop.SetValue(Me, TypeDescriptor.GetConverter(prop.PropertyType).ConvertFromInvariantString(line.Substring(split + 1).Trim()))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes every setting to the file; False when it can't be written.
    ''' </summary>
    Public Function Save() As Boolean
        Try
            ' The whole file is rewritten from the properties, so its comment lines and unknown
            ' names are dropped.
            File.WriteAllLines(_path, GetType(AppConfiguration).GetProperties().Select(
                Function(p) p.Name & "=" & TypeDescriptor.GetConverter(p.PropertyType).ConvertToInvariantString(p.GetValue(Me))))
            Return True
        Catch ex As Exception
            ' A write or conversion failure is logged with its message and reported as False
            ' instead of being thrown.
            WriteToLog(RenleTro.Logger.LogLevel.Error, "Settings not saved: {0}", ex.Message)
            Return False
        End Try
    End Function

End Class

Public NotInheritable Class ELDENIA

    Public Shared ReadOnly Property AppDir As String = AppDomain.CurrentDomain.BaseDirectory

End Class

Public NotInheritable Class AppDataPaths

    ''' <summary>
    ''' The program's folder under the user's local application data, made if missing.
    ''' </summary>
    Public Shared Function GetDataFolderPath() As String
        ' CreateDirectory returns the existing folder when it is already there, so every call
        ' gives the same full path.
        Return Directory.CreateDirectory(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "CabineTRACK")).FullName
    End Function

End Class

''' <summary>
''' The program's one log, written through the library's Logger.
''' </summary>
Public Module AppLog

    Public Sub WriteToLog(Level As RenleTro.Logger.LogLevel, Format As String, ParamArray Args() As Object)
        RenleTro.Logger.Log(Level, Format, Args)
    End Sub

End Module

''' <summary>
''' The stored form of a password: its SHA-256 hash.
''' </summary>
Public NotInheritable Class Password

    Public Shared Function [Get](Value As String) As String
        Return EncryptStringSHA256(Value)
    End Function

End Class
