Imports Microsoft.Win32

''' <summary>The rules, branches and error paths that the jobs rest on.</summary>
Public Class RuleTests
    Inherits MachineTest

    Private Sub Snapshot(ByVal number As Integer, ByVal installDate As String)
        WriteInstance("wmi/root/cimv2/Win32_ShadowCopy/" & number, "ID={00000000-0000-0000-0000-00000000000" & number & "}",
                      "InstallDate=" & installDate & ".000000+000", "DeviceObject=\\?\GLOBALROOT\Device\HarddiskVolumeShadowCopy" & number,
                      "VolumeName=\\?\Volume{3c1f9a52-6a4e-4d7b-9d1e-2f4b8c0e7a11}\")
    End Sub

    Private Sub RestorePoint(ByVal number As Integer, ByVal type As Integer, ByVal creationTime As String, ByVal description As String)
        WriteInstance("wmi/root/default/SystemRestore/" & number, "SequenceNumber=" & number, "Description=" & description,
                      "RestorePointType=" & type, "CreationTime=" & creationTime & ".000000+000")
    End Sub

    <Fact>
    Public Sub ListMatchesSnapshotsMadeUpTo60SecondsAfterARestorePoint()
        ' Both folders are emptied so that only the four pairs below exist. Each pair is on its
        ' own day, with its snapshot 0, 30 or 61 seconds after the point, or 1 second before it.
        Directory.Delete(Path.Combine(Machine, "wmi", "root", "cimv2", "Win32_ShadowCopy"), True)
        Directory.Delete(Path.Combine(Machine, "wmi", "root", "default", "SystemRestore"), True)
        Snapshot(1, "20261101100000") : RestorePoint(1, 0, "20261101100000", "same second")
        Snapshot(2, "20261102100030") : RestorePoint(2, 7, "20261102100000", "30 seconds before")
        Snapshot(3, "20261103100101") : RestorePoint(3, 14, "20261103100000", "61 seconds before")
        Snapshot(4, "20261104095959") : RestorePoint(4, 14, "20261104100000", "1 second after")
        Start()
        Click("btnListSystemRestore")
        ' Only pairs 1 and 2 fall within the window, and they are listed newest first; types 0 and
        ' 7 show as Application Install and System Checkpoint.
        Assert.Equal({"2|C:|System Checkpoint|30 seconds before", "1|C:|Application Install|same second"}, Rows())
    End Sub

    <Fact>
    Public Sub StateIsUnknownWithoutRPSessionInterval()
        ' MachineTest's constructor writes the value back for the next test; without it the state
        ' is Unknown and both Enable and Disable are offered.
        Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion\SystemRestore", True).DeleteValue("RPSessionInterval")
        Start()
        Assert.Equal("Unknown", Ctl(Of Label)("lblSystemRestoreEnabledDisabled").Text)
        Assert.Equal("Create Delete Disable Enable Launch System Protection List Mount Restore", EnabledButtons())
    End Sub

    <Theory>
    <InlineData(512, "512.0 Bytes")>
    <InlineData(1500, "1 KB")>
    <InlineData(1572864, "1.5 MB")>
    Public Sub DiskSpaceIsShownInBinaryUnits(ByVal bytes As Long, ByVal expected As String)
        ' Key c replaces any file of that name in the copy. 1500 / 1024 is about 1.46, shown as 1
        ' KB; 1572864 is 1.5 x 1048576, shown as 1.5 MB.
        WriteInstance("wmi/root/cimv2/Win32_ShadowStorage/c", "UsedSpace=" & bytes, "MaxSpace=" & bytes)
        Start().GetDiskSpaceUsedByRestorePoints()
        Assert.Equal(expected, Ctl(Of Label)("lblDiskSpaceUsedBySystemRestore").Text)
        Assert.Equal(expected, Ctl(Of Label)("lblMaxSpaceAvailableToSystemRestore").Text)
    End Sub

    <Fact>
    Public Sub DiskSpaceIsUnknownWhenWmiHasNoShadowStorage()
        Directory.Delete(Path.Combine(Machine, "wmi", "root", "cimv2", "Win32_ShadowStorage"), True)
        Start().GetDiskSpaceUsedByRestorePoints()
        Assert.Equal("Unknown", Ctl(Of Label)("lblDiskSpaceUsedBySystemRestore").Text)
    End Sub

    <Theory>
    <InlineData("btnMountSystemRestore")>
    <InlineData("btnDeleteSystemRestore")>
    <InlineData("btnRestoreSystemRestore")>
    Public Sub ActionsWithoutASelectedPointWarn(ByVal button As String)
        Start()
        Click("btnListSystemRestore")
        ' No row is selected, and OK answers the Error box; the two copied points and the absent
        ' pending-restore show that nothing was deleted or restored.
        AnswerNextDialog("OK")
        Click(button)
        Assert.Equal({"Error"}, DialogCaptions)
        Assert.Equal(2, Directory.GetFiles(Path.Combine(Machine, "wmi", "root", "default", "SystemRestore")).Length)
        Assert.False(File.Exists(Path.Combine(Machine, "pending-restore")))
    End Sub

    <Fact>
    Public Sub MountOnServerReadsTheSnapshotPathColumn()
        WriteInstance("wmi/root/cimv2/Win32_OperatingSystem/0", "Caption=Microsoft Windows Server 2019 Standard")
        Start()
        Click("btnListShadowCopy")
        ' On a server the list holds shadow copies, with row 0 being snapshot 2, whose
        ' Windows\win.ini must show through the link after mounting.
        SelectRow(0)
        Click("btnMountSystemRestore")
        Assert.True(File.Exists(Path.Combine(Path.Combine(Machine, "C") & "\HarddiskVolumeShadowCopy2", "Windows", "win.ini")))
        Assert.Contains("HarddiskVolumeShadowCopy2", StandInLog("explorer.exe"))
    End Sub

    <Fact>
    Public Sub DeleteReportsAFailedRemoval()
        Start()
        Click("btnListSystemRestore")
        SelectRow(1)
        ' The file is removed after listing, so the row stays but the removal fails. Answers are
        ' queued in dialog order, Yes for Confirm then OK for Error, and the status stays empty.
        File.Delete(Path.Combine(Machine, "wmi", "root", "default", "SystemRestore", "1"))
        AnswerNextDialog("Yes")
        AnswerNextDialog("OK")
        Click("btnDeleteSystemRestore")
        Assert.Equal({"Confirm", "Error"}, DialogCaptions)
        Assert.Equal("", Ctl(Of TextBox)("tbStatusSystemRestore").Text)
    End Sub

    <Fact>
    Public Sub CreateIsCancelledByAnEmptyName()
        Start()
        ' Cancel makes the InputBox return an empty string, so no point is added. The two interval
        ' values must not be left at 0, though a missing value, read as Nothing, also passes.
        AnswerNextDialog("Cancel")
        Click("btnCreateSystemRestore")
        Assert.Equal("Restore point creation cancelled by user.", Ctl(Of TextBox)("tbStatusSystemRestore").Text)
        Assert.Equal(2, Directory.GetFiles(Path.Combine(Machine, "wmi", "root", "default", "SystemRestore")).Length)
        Assert.NotEqual(0, Registry.GetValue(SystemRestoreKey, "RPGlobalInterval", Nothing))
        Assert.NotEqual(0, Registry.GetValue(SystemRestoreKey, "SystemRestorePointCreationFrequency", Nothing))
    End Sub

    <Fact>
    Public Sub CreateNamesABlankNameByDefault()
        Start()
        ' A name of only spaces gets the default description, and the new point is number 3.
        AnswerNextDialog("OK", "   ")
        Click("btnCreateSystemRestore")
        Assert.Equal("3|C:|System Checkpoint|Manually created checkpoint", Rows()(0))
    End Sub

    <Fact>
    Public Sub RestoreRefusesAWindowsBackupPoint()
        ' Rewrites the copied point 2 with type 15; Restore must stop at a Warning and write no
        ' pending-restore.
        RestorePoint(2, 15, "20261208093000", "Backup set")
        Start()
        Click("btnListSystemRestore")
        SelectRow(0)
        AnswerNextDialog("OK")
        Click("btnRestoreSystemRestore")
        Assert.Equal({"Warning"}, DialogCaptions)
        Assert.False(File.Exists(Path.Combine(Machine, "pending-restore")))
    End Sub

    <Fact>
    Public Sub RestoreOfAPointThatIsGoneRestartsNothing()
        Start()
        Click("btnListSystemRestore")
        SelectRow(0)
        File.Delete(Path.Combine(Machine, "wmi", "root", "default", "SystemRestore", "2"))
        Click("btnRestoreSystemRestore")
        Assert.Equal("Could not restore to restore point 2", Ctl(Of TextBox)("tbStatusSystemRestore").Text)
    End Sub
End Class
