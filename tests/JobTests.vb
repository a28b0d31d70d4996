Imports Microsoft.Win32

''' <summary>One test a job, through Form1 as the program shows it.</summary>
Public Class JobTests
    Inherits MachineTest

    ''' <summary>
    ''' The copy's client caption and an RPSessionInterval of 1, written by MachineTest's
    ''' constructor, give Enabled. EnabledButtons sorts the texts of the visible, enabled buttons
    ''' and joins them with spaces, so seven buttons are expected here. Launch System Protection is
    ''' one of them, and Enable and Unmount are absent.
    ''' </summary>
    <Fact>
    Public Sub StartOnClient()
        Start()
        Assert.Equal("Microsoft Windows 10 Pro", Ctl(Of Label)("lblOSName").Text)
        Assert.Equal("Enabled", Ctl(Of Label)("lblSystemRestoreEnabledDisabled").Text)
        Assert.Equal(5, Ctl(Of ListView)("lvRestorePoints").Columns.Count)
        Assert.False(Ctl(Of Button)("btnListShadowCopy").Visible)
        Assert.Equal("Create Delete Disable Launch System Protection List Mount Restore", EnabledButtons())
        Assert.Equal("Disk space used by System Restore:", Ctl(Of Label)("lblDiskSpaceTitle").Text)
    End Sub

    <Fact>
    Public Sub StartOnServer()
        ' Writing instance key 0 replaces any file of that name in the copy, and the server
        ' caption switches Form1 to its shadow-copy layout.
        WriteInstance("wmi/root/cimv2/Win32_OperatingSystem/0", "Caption=Microsoft Windows Server 2019 Standard")
        Start()
        Assert.Equal(4, Ctl(Of ListView)("lvRestorePoints").Columns.Count)
        Assert.True(Ctl(Of Button)("btnListShadowCopy").Visible)
        Assert.False(Ctl(Of Button)("btnListSystemRestore").Visible)
        Assert.False(Ctl(Of Button)("btnCreateSystemRestore").Visible)
        Assert.False(Ctl(Of Label)("lblSystemRestoreEnabledDisabledTitle").Visible)
        Assert.Equal("Max space available to Shadow Copy:", Ctl(Of Label)("lblMaxSpaceAvailableToSystemRestoreTitle").Text)
    End Sub

    <Fact>
    Public Sub ListRestorePoints()
        Start()
        Click("btnListSystemRestore")
        ' Rows drops each item's first subitem and joins the rest with |, giving number, drive,
        ' type and description, with point 2 first; that row's Tag is snapshot 2's device path.
        Assert.Equal({"2|C:|System Checkpoint|Before driver update", "1|C:|Application Install|Installed Example App"}, Rows())
        Assert.Equal("\\?\GLOBALROOT\Device\HarddiskVolumeShadowCopy2", Ctl(Of ListView)("lvRestorePoints").Items(0).Tag)
    End Sub

    <Fact>
    Public Sub ListShadowCopies()
        WriteInstance("wmi/root/cimv2/Win32_OperatingSystem/0", "Caption=Microsoft Windows Server 2019 Standard")
        Start()
        Click("btnListShadowCopy")
        Assert.Equal({"C:|a4e8b7d2-3c5f-4a19-b6e0-7d2f9c1a8e42|\\?\GLOBALROOT\Device\HarddiskVolumeShadowCopy2",
                      "C:|6f0d2c3e-8b1a-4f57-9e2d-1a7c5b3e9f01|\\?\GLOBALROOT\Device\HarddiskVolumeShadowCopy1"}, Rows())
    End Sub

    <Fact>
    Public Sub DiskSpaceSumsEveryShadowStorage()
        ' 536870912 is 512 x 1024 x 1024 and 1099511627776 is 1024 to the fourth power; 2.00 GB is
        ' reached only by adding this used space to the storage already in the copy.
        WriteInstance("wmi/root/cimv2/Win32_ShadowStorage/d", "UsedSpace=536870912", "MaxSpace=1099511627776")
        Start()
        Click("btnListSystemRestore")
        Assert.Equal("2.00 GB", Ctl(Of Label)("lblDiskSpaceUsedBySystemRestore").Text)
        Assert.Equal("1.0 TB", Ctl(Of Label)("lblMaxSpaceAvailableToSystemRestore").Text)
    End Sub

    <Fact>
    Public Sub MountLinksTheSnapshotAndOpensExplorer()
        Start()
        Click("btnListSystemRestore")
        ' Row 1 is point 1, whose snapshot is HarddiskVolumeShadowCopy1; reading notes.txt through
        ' the link shows that it reaches the snapshot's files.
        SelectRow(1)
        Click("btnMountSystemRestore")
        Dim link As String = Path.Combine(Machine, "C") & "\HarddiskVolumeShadowCopy1"
        Assert.Equal("Meeting notes, 1 December." & vbLf, File.ReadAllText(Path.Combine(link, "Users", "Public", "notes.txt")))
        Assert.Contains("explorer.exe " & Path.Combine(Machine, "C") & "HarddiskVolumeShadowCopy1", StandInLog("explorer.exe"))
        Assert.Equal("Unmount", EnabledButtons())
    End Sub

    <Fact>
    Public Sub UnmountRemovesOnlyTheLink()
        Start()
        Click("btnListSystemRestore")
        SelectRow(1)
        Click("btnMountSystemRestore")
        StandInLog("explorer.exe") ' lets the explorer stand-in finish before the test's folder goes
        Click("btnUnmountSystemRestore")
        ' The link goes, but the snapshot under GLOBALROOT\Device keeps its files.
        Assert.False(Directory.Exists(Path.Combine(Machine, "C") & "\HarddiskVolumeShadowCopy1"))
        Assert.True(File.Exists(Path.Combine(Machine, "GLOBALROOT", "Device", "HarddiskVolumeShadowCopy1", "Users", "Public", "notes.txt")))
        Assert.Equal("Create Delete Disable Launch System Protection List Mount Restore", EnabledButtons())
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheRestorePoint()
        Start()
        Click("btnListSystemRestore")
        SelectRow(1)
        ' Queued before the click because the confirmation is modal: PerformClick returns only
        ' after MachineTest's timer finds the dialog and clicks Yes.
        AnswerNextDialog("Yes")
        Click("btnDeleteSystemRestore")
        Assert.Equal({"Confirm"}, DialogCaptions)
        Assert.Equal({"2|C:|System Checkpoint|Before driver update"}, Rows())
        Assert.Equal("Restore point 1 deleted successfully", Ctl(Of TextBox)("tbStatusSystemRestore").Text)
    End Sub

    <Fact>
    Public Sub LaunchSystemProtection()
        Start()
        Click("btnLaunchSystemProtection")
        Assert.Contains("RunDll32.exe shell32.dll,Control_RunDLL sysdm.cpl,,4", StandInLog("RunDll32.exe"))
    End Sub

    <Fact>
    Public Sub CreateRestorePoint()
        Start()
        AnswerNextDialog("OK", "before update")
        Click("btnCreateSystemRestore")
        Assert.Equal("Restore Point created successfully", Ctl(Of TextBox)("tbStatusSystemRestore").Text)
        Assert.Equal("3|C:|System Checkpoint|before update", Rows()(0))
        Assert.Equal(3, Rows().Length)
    End Sub

    <Fact>
    Public Sub EnableSystemRestore()
        ' Set before Start so that Load reads System Restore as off.
        Registry.SetValue(SystemRestoreKey, "RPSessionInterval", 0)
        Start()
        Click("btnEnableSystemRestore")
        Assert.Equal("Enabled", Ctl(Of Label)("lblSystemRestoreEnabledDisabled").Text)
        Assert.Equal(1, Registry.GetValue(SystemRestoreKey, "RPSessionInterval", Nothing))
        Assert.False(Ctl(Of Button)("btnEnableSystemRestore").Enabled)
    End Sub

    <Fact>
    Public Sub DisableSystemRestore()
        Start()
        Click("btnDisableSystemRestore")
        Assert.Equal("Disabled", Ctl(Of Label)("lblSystemRestoreEnabledDisabled").Text)
        Assert.Equal(Color.Red, Ctl(Of Label)("lblSystemRestoreEnabledDisabled").ForeColor)
        Assert.Equal(0, Registry.GetValue(SystemRestoreKey, "RPSessionInterval", Nothing))
        ' With System Restore off, only Enable and Launch System Protection stay usable.
        Assert.Equal("Enable Launch System Protection", EnabledButtons())
    End Sub

    <Fact>
    Public Sub RestoreRequestsTheRestart()
        Start()
        Click("btnListSystemRestore")
        SelectRow(0)
        Click("btnRestoreSystemRestore")
        Assert.Equal("Restore in progress - computer will automatically reboot shortly", Ctl(Of TextBox)("tbStatusSystemRestore").Text)
        Assert.Equal("2" & vbLf, File.ReadAllText(Path.Combine(Machine, "pending-restore")))
        Assert.Contains("shutdown -r -t 00", StandInLog("shutdown"))
    End Sub
End Class
