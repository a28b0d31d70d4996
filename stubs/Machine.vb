' Stand-in for the Windows host: the machine folder named by STANDIN_MACHINE, the root\default
' SystemRestore WMI provider and GetObject's "winmgmts:" moniker. See README.md.
Imports System.IO
Imports System.Management
Imports Microsoft.Win32

Namespace WindowsStandIn

    Public Module Machine
        ' A path below the machine folder; each part matches an existing name case-insensitively.
        Public Function Find(ByVal relativePath As String) As String
            Dim folder As String = Environment.GetEnvironmentVariable("STANDIN_MACHINE")
            For Each part As String In relativePath.Split("\"c, "/"c)
                Dim name As String = part
                If Directory.Exists(folder) Then
                    For Each entry As String In Directory.GetFileSystemEntries(folder)
                        If Path.GetFileName(entry).Equals(part, StringComparison.OrdinalIgnoreCase) Then name = Path.GetFileName(entry)
                    Next
                End If
                folder = Path.Combine(folder, name)
            Next
            Return folder
        End Function

        Public Function Provider(ByVal className As String) As Object
            If Not className.Equals("SystemRestore", StringComparison.OrdinalIgnoreCase) Then Throw New ManagementException("No provider for " & className)
            Return New SystemRestoreProvider()
        End Function
    End Module

    ' The root\default SystemRestore provider.
    Public Class SystemRestoreProvider
        Private Const KeyName As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion\SystemRestore"

        Public Function Enable(ByVal drive As String) As Integer
            Registry.SetValue(KeyName, "RPSessionInterval", 1)
            Return 0
        End Function

        Public Function Disable(ByVal drive As String) As Integer
            Registry.SetValue(KeyName, "RPSessionInterval", 0)
            Return 0
        End Function

        ' Adds the next restore point and a snapshot of the system volume made at the same time:
        ' a copy of the system drive folder C/ under GLOBALROOT/Device.
        Public Function CreateRestorePoint(ByVal description As String, ByVal restorePointType As Integer, ByVal eventType As Integer) As Integer
            Dim created As String = DateTime.UtcNow.ToString("yyyyMMddHHmmss.ffffff", Globalization.CultureInfo.InvariantCulture) & "+000"
            Dim points As String = Directory.CreateDirectory(Find("wmi\root\default\SystemRestore")).FullName
            Dim sequenceNumber As Integer = NextNumber(Directory.GetFiles(points), "")
            File.WriteAllLines(Path.Combine(points, sequenceNumber.ToString()), {"SequenceNumber=" & sequenceNumber,
                "Description=" & description, "RestorePointType=" & restorePointType, "CreationTime=" & created})

            Dim devices As String = Directory.CreateDirectory(Find("GLOBALROOT\Device")).FullName
            Dim snapshot As Integer = NextNumber(Directory.GetDirectories(devices), "HarddiskVolumeShadowCopy")
            FileIO.FileSystem.CopyDirectory(Find("C"), Path.Combine(devices, "HarddiskVolumeShadowCopy" & snapshot))
            Dim volumeName As String = Nothing
            For Each volume As ManagementObject In New ManagementClass("Win32_Volume").GetInstances()
                If "C:".Equals(volume("DriveLetter")) Then volumeName = volume("DeviceID")
            Next
            Dim copies As String = Directory.CreateDirectory(Find("wmi\root\cimv2\Win32_ShadowCopy")).FullName
            File.WriteAllLines(Path.Combine(copies, snapshot.ToString()), {"ID=" & Guid.NewGuid().ToString("B"), "InstallDate=" & created,
                "DeviceObject=\\?\GLOBALROOT\Device\HarddiskVolumeShadowCopy" & snapshot, "VolumeName=" & volumeName})
            Return 0
        End Function

        ' Records the point as pending in the machine folder; the restart is left to shutdown.
        Public Function Restore(ByVal sequenceNumber As Integer) As Integer
            If Not File.Exists(Path.Combine(Find("wmi\root\default\SystemRestore"), sequenceNumber.ToString())) Then Return 13
            File.WriteAllText(Find("pending-restore"), sequenceNumber & vbLf)
            Return 0
        End Function

        ' One more than the highest number that follows prefix in the entries' names.
        Private Shared Function NextNumber(ByVal entries As String(), ByVal prefix As String) As Integer
            Dim highest As Integer = 0
            For Each entry As String In entries
                Dim number As Integer
                If Integer.TryParse(Path.GetFileName(entry).Substring(prefix.Length), number) Then highest = Math.Max(highest, number)
            Next
            Return highest + 1
        End Function
    End Class

End Namespace

' Mono's GetObject binds no "winmgmts:" moniker; this one returns the WMI class's provider.
Public Module WmiMoniker
    Public Function GetObject(Optional ByVal PathName As String = Nothing, Optional ByVal [Class] As String = Nothing) As Object
        If PathName IsNot Nothing AndAlso PathName.StartsWith("winmgmts:", StringComparison.OrdinalIgnoreCase) Then
            Return WindowsStandIn.Machine.Provider(PathName.Substring(PathName.LastIndexOf(":"c) + 1))
        End If
        Return Interaction.GetObject(PathName, [Class])
    End Function
End Module
