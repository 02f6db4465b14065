' Keeps the clock's registration data under the current user's registry hive and checks whether it
' is valid. Save writes the first name, last name and serial into a Clock subkey, creating the two
' parent keys first. IsRegistered, FirstName and LastName read those values back, and Install adds
' a timestamp to the same key. The reading methods swallow exceptions, so a missing key gives the
' return type's default result. GetDays stands apart and measures age from the creation time of
' the folder that holds the running executable.
Imports Microsoft.Win32
Imports System.IO
Imports Microsoft.VisualBasic.Strings

Public Class Register
    ''' <summary>
    ''' Creates HKCU\SOFTWARE\SeltaZo\Clock as needed and stores the three values there.
    ''' </summary>
    Public Shared Function Save(ByVal FirstName As String, ByVal LastName As String, ByVal SerialNumber As String) As Boolean
        ' Each parent level is opened writable only so the next child can be created; CreateSubKey
        ' opens a key that already exists, so repeated saves don't fail.
        Dim registryKey As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE", True)
        registryKey.CreateSubKey("SeltaZo")

        Dim Company As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE").OpenSubKey("SeltaZo", True)
        Company.CreateSubKey("Clock")

        ' The innermost key must be opened writable, because SetValue throws on a key opened
        ' read-only.
        Dim Clock As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE").OpenSubKey("SeltaZo").OpenSubKey("Clock", True)
        Clock.SetValue("FirstName", FirstName)
        Clock.SetValue("LastName", LastName)
        Clock.SetValue("SerialNumber", SerialNumber)

        registryKey.Close()

        Return (0)
    End Function

    Public Shared Function IsRegistered() As Boolean

        Dim SerialMonth As Long
        Dim SerialYear As Long
        Dim SerialCRC As Long
        Dim CRC As Long

        Dim Key1 As Integer
        Dim Key2 As Integer

        Dim fn As String
        Dim prefix As String
        Dim ln As String
        Dim sn As String

        Try

            ' If any key in this chain is missing, OpenSubKey returns Nothing and the next call
            ' throws; the empty Catch then lets the function return False.
            Dim Clock As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE").OpenSubKey("SeltaZo").OpenSubKey("Clock")

            fn = CType(Clock.GetValue("FirstName"), String)
            ln = CType(Clock.GetValue("LastName"), String)
            sn = CType(Clock.GetValue("SerialNumber"), String)
            Clock.Close()

            Key1 = 39
            Key2 = 95
            prefix = "CLC"

            ' Serial layout by 1-based position: characters 1-3 are the prefix, 4-5 the month,
            ' 7-10 the year and 12-17 a six-digit check value; positions 6 and 11 are never read.
            If Len(sn) = 17 And Mid(sn, 1, 3) = prefix Then
                SerialMonth = Val(Mid(sn, 4, 2))
                SerialYear = Val(Mid(sn, 7, 4))

                ' Val gives 0 for non-numeric text, so a garbled month or year rejects the serial
                ' before the check value is compared.
                If SerialMonth = 0 Or SerialYear = 0 Then
                    Return (0)
                End If

                SerialCRC = Val(Mid(sn, 12, 6))
                ' Example: month 5 and year 2010 give 39*5 + 95*2010 = 195 + 190950 = 191145,
                ' which the last six characters must equal.
                CRC = Key1 * SerialMonth + Key2 * SerialYear

                If CRC = SerialCRC Then
                    Return (True)
                Else
                    Return (False)
                End If
            Else
                Return (False)
            End If

        Catch Ex As Exception

        End Try
    End Function

    Public Shared Function FirstName() As String
        Try
            Dim Clock As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE").OpenSubKey("SeltaZo").OpenSubKey("Clock")
            ' Returns Nothing when the key exists but has no FirstName value; a missing key path
            ' ends in the Catch with the same result.
            Return CType(Clock.GetValue("FirstName"), String)
        Catch Ex As Exception

        End Try
    End Function

    Public Shared Function LastName() As String
        Try
            Dim Clock As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE").OpenSubKey("SeltaZo").OpenSubKey("Clock")
            Return CType(Clock.GetValue("LastName"), String)
        Catch Ex As Exception

        End Try
    End Function

    Public Shared Sub Install()
        Try
            Dim Clock As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE").OpenSubKey("SeltaZo").OpenSubKey("Clock", True)
            ' The time is stored as text in the current culture's format; if Save has not created
            ' the key yet, the write is silently skipped.
            Clock.SetValue("Installed", Date.Now.ToString)
            Clock.Close()
        Catch Ex As Exception

        End Try


    End Sub

    Public Shared Function GetDays() As Integer
        Dim dtCreated As Date
        Try
            ' The folder of the running process's main module is used, not the current working
            ' directory.
            Dim DirInfo As New DirectoryInfo(Path.GetDirectoryName(System.Diagnostics.Process.GetCurrentProcess.MainModule.FileName))
            dtCreated = DirInfo.CreationTime
        Catch Ex As Exception

        End Try

        ' Counts days from the folder's creation time to today, so a folder made 10 days ago gives
        ' 10. If the folder can't be read, dtCreated keeps the default Date.
        Return DateDiff(DateInterval.Day, dtCreated, Today)
    End Function
End Class
