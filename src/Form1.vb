' Lists, creates, mounts, deletes and rolls back Windows System Restore points on client editions,
' and lists Volume Shadow Copy snapshots on server editions, all from one Windows Forms window. At
' load, the operating system caption read through WMI sets serverOS, and that flag decides which
' buttons, list columns and list handler apply. The list handlers enumerate VSS snapshots through
' AlphaVSS, pair them with WMI data, fill lvRestorePoints, sort it newest first with
' ListViewComparer and refresh the disk-space labels. Mount and unmount build the same link path
' under the system drive root from the selected row, so the row must not change between them.
' CheckSystemRestoreState re-derives button states from the registry after load, enable, disable
' and unmount.
Imports System.Management
Imports System.Security.Principal
Imports System.IO
Imports System.Runtime.InteropServices
Imports Alphaleonis.Win32.Vss

''' <summary>
''' Main window; the selected row of lvRestorePoints is the shared input for the mount, unmount,
''' delete and restore handlers, and several handlers flip the same group of controls on or off
''' together.
''' </summary>
Public Class Form1
    ''' <summary>
    ''' Native call used by delete; it receives the restore point's sequence number, and the caller
    ''' treats a return of 0 as success.
    ''' </summary>
    Declare Function SRRemoveRestorePoint Lib "srclient.dll" (ByVal dwRPNum As UInt32) As UInt32
    ''' <summary>
    ''' Marshals both paths as wide strings; mount passes dwFlags 1 to ask for a directory link, and
    ''' the Boolean result decides whether the UI switches into mounted mode.
    ''' </summary>
    Declare Auto Function CreateSymbolicLink Lib "kernel32.dll" (<MarshalAs(UnmanagedType.LPWStr)> ByVal lpSymLinkFileName As String, <MarshalAs(UnmanagedType.LPWStr)> ByVal lpTargetFileName As String, ByVal dwFlags As UInt32) As Boolean
    ' Class to hold the System Drive
    Dim SystemDrive As String
    ''' <summary>
    ''' Set once in Form1_Load; mount and unmount read it to decide whether the snapshot path is in
    ''' the item Tag or in column 3, and unmount reads it to skip the registry state check on
    ''' servers.
    ''' </summary>
    Dim serverOS As Boolean = False
    Dim m_SortingColumn As ColumnHeader

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim osName As String = Nothing
        Dim Query As String = "SELECT * FROM Win32_OperatingSystem"
        Dim Search As New ManagementObjectSearcher(Query)
        ' Only the first Win32_OperatingSystem instance is read, because of the Exit For; its
        ' trimmed Caption becomes both the label text and the input for server detection.
        For Each operatingSystem As ManagementObject In Search.Get()
            osName = operatingSystem.Properties("Caption").Value.ToString().Trim()
            Console.WriteLine(osName)
            lblOSName.Text = osName
            Exit For
        Next operatingSystem

        ' A plain substring test on the caption; String.Contains is case-sensitive, so only a
        ' caption containing "Server" with that capitalisation counts as a server edition.
        If osName.Contains("Server") Then
            serverOS = True
            Console.WriteLine("Server OS detected")
        Else
            serverOS = False
            Console.WriteLine("Non server OS detected")
        End If

        ' Get the System Drive Value
        SystemDrive = Environment.ExpandEnvironmentVariables("%SystemDrive%")
        ' The expanded variable has no trailing separator, so a value such as "C:" becomes "C:\";
        ' mount uses it as the folder where links are created, and enable/disable pass it to WMI
        ' as the drive argument.
        SystemDrive = SystemDrive & "\"

        ' check the state of system restore when the form loads
        If Not serverOS Then
            ' Servers skip the registry check and hide its title label, so the enable/disable
            ' state is never shown there.
            CheckSystemRestoreState
        Else
            lblSystemRestoreEnabledDisabledTitle.Visible = False
        End If

        ' Set certain buttons visible/invisible depending on if the OS is client or server
        If serverOS Then
            ' On servers only the shadow-copy listing and mount/unmount remain visible; on clients
            ' the shadow-copy list button is hidden instead.
            btnLaunchSystemProtection.Visible = False
            btnCreateSystemRestore.Visible = False
            btnEnableSystemRestore.Visible = False
            btnDisableSystemRestore.Visible = False
            btnDeleteSystemRestore.Visible = False
            btnRestoreSystemRestore.Visible = False
            btnListSystemRestore.Visible = False
            btnListShadowCopy.Visible = True
        Else
            btnListShadowCopy.Visible = False
        End If

        ' Change title for disk spaces between client and server
        If serverOS Then
            lblDiskSpaceTitle.Text = "Disk space used by Shadow Copy:"
            lblMaxSpaceAvailableToSystemRestoreTitle.Text = "Max space available to Shadow Copy:"
        Else
            lblDiskSpaceTitle.Text = "Disk space used by System Restore:"
            lblMaxSpaceAvailableToSystemRestoreTitle.Text = "Max space available to System Restore:"
        End If

        'Set view as details
        lvRestorePoints.View = View.Details
        lvRestorePoints.GridLines = True
        ' Headers cannot be clicked, so the only ordering is the descending date sort applied
        ' after each listing.
        lvRestorePoints.HeaderStyle = ColumnHeaderStyle.Nonclickable
        lvRestorePoints.FullRowSelect = True
        lvRestorePoints.ShowItemToolTips = True
        ' With single selection, SelectedItems(0) is the one row that mount, unmount, delete and
        ' restore act on.
        lvRestorePoints.MultiSelect = False

        'Add Columns
        If Not serverOS Then
            ' Column order is relied on elsewhere: delete and restore read the sequence number
            ' from column 1, and restore checks the type text in column 3 against "Windows
            ' Backup".
            lvRestorePoints.Columns.Add("Date/Time", 120)
            lvRestorePoints.Columns.Add("Seq. Number", 90)
            lvRestorePoints.Columns.Add("Drive", 50)
            lvRestorePoints.Columns.Add("Type", 120)
            lvRestorePoints.Columns.Add("Description", 350)
        Else
            ' In the server layout column 3 holds the snapshot device path, which mount and
            ' unmount read back from the row text, because server rows carry no Tag.
            lvRestorePoints.Columns.Add("Date/Time", 120)
            lvRestorePoints.Columns.Add("Drive", 50)
            lvRestorePoints.Columns.Add("Snapshot ID", 220)
            lvRestorePoints.Columns.Add("Snapshot Path", 320)
        End If

        'Disable the mount and unmount buttons
        btnUnmountSystemRestore.Enabled = False

        'Set status as readonly and not tab-able
        tbStatusSystemRestore.ReadOnly = True
        tbStatusSystemRestore.TabStop = False

    End Sub

    ''' <summary>
    ''' Rebuilds the client list from VSS snapshots, keeping only those that can be matched to a WMI
    ''' SystemRestore entry. For each snapshot it scans every restore point for one created at most
    ''' 60 seconds before the snapshot, takes the description, sequence number and type from it,
    ''' looks up the drive letter, then sorts the rows and refreshes the space labels.
    ''' </summary>
    Private Sub btnListSystemRestore_Click(sender As Object, e As EventArgs) Handles btnListSystemRestore.Click
        'Clear ListView
        lvRestorePoints.Items.Clear()
        ' Create a new VssFactory
        Dim factory As IVssFactory = VssFactoryProvider.Default.GetVssFactory()

        ' Create a new IVssBackupComponents object.
        Dim backupComponents As IVssBackupComponents = factory.CreateVssBackupComponents()

        ' InitializeForBackup has to come before SetContext and QuerySnapshots; the All context
        ' makes the query return snapshots of every VSS context, not only backup snapshots.
        backupComponents.InitializeForBackup(Nothing)
        backupComponents.SetContext(VssSnapshotContext.All)

        For Each snapshotProperties As VssSnapshotProperties In backupComponents.QuerySnapshots()
            ' These values are reset for each snapshot, so data from an earlier match cannot carry
            ' over; a sequenceNumber still at 0 after the scan means no restore point matched.
            Dim Snapshotdatetime As New DateTime()
            Dim SnapshotDescription As String = ""
            Dim sequenceNumber As Integer = 0
            Dim restorePointType As String = ""
            Dim driveLetter As String = ""
            Dim snapshotPath As String = ""
            Snapshotdatetime = snapshotProperties.CreationTimestamp
            snapshotPath = snapshotProperties.SnapshotDeviceObject

            ' Search WMI to find System restore point with closest datetime to the snapshot datetime
            ' If a match is found, get the metadata associated with that point (mainly the name, i.e Description and the type i.e. restarepointtype
            Dim DateTimeDif As Long = Nothing
            ' The SystemRestore instances are fetched again for every snapshot, so the cost grows
            ' with snapshots times restore points.
            Dim mc As New ManagementClass("root\default:SystemRestore")
            Dim moc As ManagementObjectCollection = mc.GetInstances()
            For Each mo As ManagementObject In moc
                Dim WMIRestoreCreationTime As String = mo.GetPropertyValue("CreationTime").ToString
                Dim WMICreationDate As DateTime = ManagementDateTimeConverter.ToDateTime(WMIRestoreCreationTime)
                ' The difference is snapshot time minus restore point time, in seconds. A point at
                ' 10:00:00 with a snapshot at 10:00:12 gives 12 and matches; a snapshot at
                ' 10:01:05 gives 65 and does not; a snapshot taken before the point gives a
                ' negative value and does not. The loop never exits early, so when several points
                ' fall inside the window, the last one enumerated wins.
                DateTimeDif = DateAndTime.DateDiff(DateInterval.Second, WMICreationDate, Snapshotdatetime)
                If (DateTimeDif >= 0 And DateTimeDif <= 60) Then    ' If 0 then exact match, if larger number then less close to snapshot datetime
                    SnapshotDescription = mo.GetPropertyValue("Description")
                    sequenceNumber = mo.GetPropertyValue("SequenceNumber")
                    ' Numeric type codes become display labels; both 4 and 17 show as "Windows
                    ' Update". A code not listed here, for example 2, is stored as its number
                    ' converted to text.
                    Select Case mo.GetPropertyValue("RestorePointType")
                        Case 0
                            restorePointType = "Application Install"
                        Case 1
                            restorePointType = "Application Uninstall"
                        Case 3
                            restorePointType = "System Restore"
                        Case 4
                            restorePointType = "Windows Update"
                        Case 5
                            restorePointType = "Program Maintenance"
                        Case 6
                            restorePointType = "Restore"
                        Case 7
                            restorePointType = "System Checkpoint"
                        Case 10
                            restorePointType = "Device Driver Install"
                        Case 11
                            restorePointType = "First Run"
                        Case 12
                            restorePointType = "Application Modified"
                        Case 13
                            restorePointType = "Cancelled Operation"
                        Case 14
                            restorePointType = "Backup"
                        Case 15
                            restorePointType = "Windows Backup"
                        Case 16
                            restorePointType = "Manual"
                        Case 17
                            restorePointType = "Windows Update"
                        Case 18
                            restorePointType = "Critical Update"
                        Case Else
                            restorePointType = mo.GetPropertyValue("RestorePointType")
                    End Select

                End If
            Next

            ' Scan all drive letters to get the device identifier from the original volume name
            ' If found set the drive letter variable to this device letter
            Dim disks As New ManagementObjectSearcher("Select * from Win32_Volume")
            ' Links the snapshot to a drive letter by exact string equality between the
            ' Win32_Volume DeviceID and the snapshot's OriginalVolumeName; if nothing matches, the
            ' Drive cell stays empty.
            For Each disk As ManagementObject In disks.Get()
                Dim oDeviceID As String = disk("DeviceID").ToString
                If oDeviceID = snapshotProperties.OriginalVolumeName Then
                    driveLetter = disk("DriveLetter")
                End If
            Next

            ' Only add to list restore points in system restore
            If sequenceNumber <> 0 Then
                ' The DateTime is turned into text with the current culture, and ListViewComparer
                ' later parses that text back as a date. The Tag keeps the snapshot device object
                ' path for mount and unmount.
                Dim item As New ListViewItem(Snapshotdatetime)
                item.Tag = snapshotPath
                ' The numeric sequence number is stored as text; delete and restore convert it
                ' back from this cell.
                item.SubItems.Add(sequenceNumber)
                item.SubItems.Add(driveLetter)
                item.SubItems.Add(restorePointType)
                item.SubItems.Add(SnapshotDescription)
                item.ToolTipText = snapshotPath
                lvRestorePoints.Items.Add(item)
            End If
        Next snapshotProperties
        ' Releases the VSS backup components; this is reached only when no call inside the loop
        ' threw.
        backupComponents.Dispose()

        ' Resort when items added
        lvRestorePoints.ListViewItemSorter = New ListViewComparer(0, SortOrder.Descending)
        ' Column 0 holds date text, so the descending comparer puts the newest snapshot first.
        lvRestorePoints.Sort()

        ' Each listing also refreshes the used and maximum shadow storage labels.
        GetDiskSpaceUsedByRestorePoints()

    End Sub


    ''' <summary>
    ''' Server counterpart of the client listing: every snapshot becomes a row with no restore point
    ''' matching and no Tag, and the device path goes into the visible Snapshot Path column, where
    ''' mount and unmount read it.
    ''' </summary>
    Private Sub btnListShadowCopy_Click(sender As Object, e As EventArgs) Handles btnListShadowCopy.Click
        'Clear ListView
        lvRestorePoints.Items.Clear()
        ' Create a new VssFactory
        Dim factory As IVssFactory = VssFactoryProvider.Default.GetVssFactory()

        ' Create a new IVssBackupComponents object.
        Dim backupComponents As IVssBackupComponents = factory.CreateVssBackupComponents()

        backupComponents.InitializeForBackup(Nothing)
        backupComponents.SetContext(VssSnapshotContext.All)

        For Each snapshotProperties As VssSnapshotProperties In backupComponents.QuerySnapshots()
            Dim snapshotId As New Guid()
            Dim Snapshotdatetime As DateTime
            Dim driveLetter As String = ""
            Dim snapshotPath As String = ""
            snapshotId = snapshotProperties.SnapshotId
            Snapshotdatetime = snapshotProperties.CreationTimestamp
            snapshotPath = snapshotProperties.SnapshotDeviceObject

            ' Scan all drive letters to get the device identifier from the original volume name
            ' If found set the drive letter variable to this device letter
            Dim disks As New ManagementObjectSearcher("Select * from Win32_Volume")
            For Each disk As ManagementObject In disks.Get()
                Dim oDeviceID As String = disk("DeviceID").ToString
                If oDeviceID = snapshotProperties.OriginalVolumeName Then
                    driveLetter = disk("DriveLetter")
                End If
            Next

            ' No Tag is set here, so server mounting depends on column 3 of the server column
            ' layout.
            Dim item As New ListViewItem(Snapshotdatetime)
            item.SubItems.Add(driveLetter)
            item.SubItems.Add(snapshotId.ToString)
            item.SubItems.Add(snapshotPath)
            lvRestorePoints.Items.Add(item)
        Next snapshotProperties
        backupComponents.Dispose()

        ' Resort when items added
        lvRestorePoints.ListViewItemSorter = New ListViewComparer(0, SortOrder.Descending)
        lvRestorePoints.Sort()

        GetDiskSpaceUsedByRestorePoints()

    End Sub

    ''' <summary>
    ''' Creates a directory symbolic link at the system drive root that points at the selected
    ''' snapshot's device object, opens it in Explorer, and locks every other control until unmount.
    ''' </summary>
    Private Sub btnMountSystemRestore_Click(sender As Object, e As EventArgs) Handles btnMountSystemRestore.Click
        'meant to be mountpoint object, but when reading tag value and passing into CreateSymbolicLink, invalid param exception occurs
        Dim mountpoint As Object = Nothing
        If (lvRestorePoints.SelectedItems.Count = 0) Then
            MessageBox.Show("You need to select a point in the list before you can mount it", "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        Else
            If Not serverOS Then
                ' On clients the path comes from the Tag set by the client listing; an item
                ' without a Tag yields Nothing, and nothing happens.
                mountpoint = lvRestorePoints.SelectedItems(0).Tag ' Get the mountpoint from the ListView tag
            Else
                mountpoint = lvRestorePoints.SelectedItems(0).SubItems(3).Text ' Get the mountpoint from the ListView tag
            End If

            If mountpoint IsNot Nothing Then
                ' The last backslash-separated segment becomes the link name; a device path such
                ' as \\?\GLOBALROOT\Device\HarddiskVolumeShadowCopy5 gives
                ' C:\HarddiskVolumeShadowCopy5 when SystemDrive is C:\.
                Dim MountPointName As String() = mountpoint.Split("\"c)
                Dim MountPath = SystemDrive + MountPointName(MountPointName.Length - 1)
                ' A trailing backslash is appended to the target so the link points at the
                ' snapshot volume's root; mountpoint is typed Object, so Split and the
                ' concatenation are resolved at run time.
                Dim success As Boolean = CreateSymbolicLink(MountPath, mountpoint & "\", 1)

                ' When link creation fails, no message appears and the controls stay as they were.
                If (success) Then
                    Dim startInfo As New ProcessStartInfo()
                    startInfo.FileName = "explorer.exe"
                    startInfo.Arguments = MountPath
                    Process.Start(startInfo)
                    'Change buttons variables
                    btnMountSystemRestore.Enabled = False
                    btnUnmountSystemRestore.Enabled = True
                    btnListSystemRestore.Enabled = False
                    btnListShadowCopy.Enabled = False
                    btnCreateSystemRestore.Enabled = False
                    btnDisableSystemRestore.Enabled = False
                    btnEnableSystemRestore.Enabled = False
                    btnRestoreSystemRestore.Enabled = False
                    btnLaunchSystemProtection.Enabled = False
                    btnDeleteSystemRestore.Enabled = False
                    lvRestorePoints.Enabled = False
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the link path from the selected row exactly as mount does, removes the link, and
    ''' re-enables the controls; without a selection nothing is removed, but on clients the state
    ''' check still runs.
    ''' </summary>
    Private Sub btnUnmountSystemRestore_Click(sender As Object, e As EventArgs) Handles btnUnmountSystemRestore.Click

        Dim mountpoint As Object = Nothing
        If (lvRestorePoints.SelectedItems.Count <> 0) Then
            If Not serverOS Then
                mountpoint = lvRestorePoints.SelectedItems(0).Tag ' Get the mountpoint from the ListView tag
            Else
                mountpoint = lvRestorePoints.SelectedItems(0).SubItems(3).Text ' Get the mountpoint from the ListView tag
            End If

            If mountpoint IsNot Nothing Then
                Dim MountPointName As String() = mountpoint.Split("\"c)
                Dim MountPath = SystemDrive + MountPointName(MountPointName.Length - 1)
                ' The non-recursive Directory.Delete removes the link entry itself, so the
                ' snapshot contents it points to are not deleted.
                Directory.Delete(MountPath)

                ' Change buttons variables
                btnMountSystemRestore.Enabled = True
                btnUnmountSystemRestore.Enabled = False
                btnListSystemRestore.Enabled = True
                btnListShadowCopy.Enabled = True
                btnCreateSystemRestore.Enabled = True
                btnDisableSystemRestore.Enabled = True
                btnEnableSystemRestore.Enabled = True
                btnRestoreSystemRestore.Enabled = True
                btnLaunchSystemProtection.Enabled = True
                btnDeleteSystemRestore.Enabled = True
                lvRestorePoints.Enabled = True
            End If
        End If

        ' Unmount has just enabled every control, so the registry check runs again to disable the
        ' controls that do not apply when System Restore is off.
        If Not serverOS Then
            CheckSystemRestoreState
        End If
    End Sub

    ''' <summary>
    ''' Deletes the selected restore point by sequence number after a Yes/No confirmation, then
    ''' rebuilds the list; any exception, for example from a non-numeric cell, is caught and
    ''' ignored, leaving the list as it was.
    ''' </summary>
    Private Sub btnDeleteSystemRestore_Click(sender As Object, e As EventArgs) Handles btnDeleteSystemRestore.Click
        If (lvRestorePoints.SelectedItems.Count <> 0) Then
            Try
                ' Column 1 is the sequence number only in the client layout; the text is converted
                ' to UInt32 at run time when passed to SRRemoveRestorePoint.
                Dim selectedSequenceNumber As String = lvRestorePoints.SelectedItems(0).SubItems(1).Text

                If selectedSequenceNumber IsNot Nothing Then
                    Dim result As Integer = MessageBox.Show("Are you sure you want to remove system restore point " & selectedSequenceNumber & "?", "Confirm", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
                    If (result = DialogResult.Yes) Then
                        Dim funcResult As UInt32 = SRRemoveRestorePoint(selectedSequenceNumber)
                        If funcResult = 0 Then
                            btnListSystemRestore.PerformClick
                            GetDiskSpaceUsedByRestorePoints
                            tbStatusSystemRestore.Text = "Restore point " & selectedSequenceNumber & " deleted successfully"
                        Else
                            MessageBox.Show("Error deleting restore point", "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        End If
                    End If
                End If
            Catch ex As Exception

            End Try
        Else
            MessageBox.Show("You need to select a point in the list before you can delete it", "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub btnLaunchSystemProtection_Click(sender As Object, e As EventArgs) Handles btnLaunchSystemProtection.Click
        ' Opens the sysdm.cpl control panel applet through rundll32 at an absolute Windows path,
        ' with fixed arguments.
        System.Diagnostics.Process.Start("C:\Windows\System32\RunDll32.exe", "shell32.dll,Control_RunDLL sysdm.cpl,,4")
    End Sub

    ''' <summary>
    ''' Asks for a name, temporarily zeroes two SystemRestore registry values, creates the point
    ''' through WMI, writes the values back, waits, then re-enables the controls and relists.
    ''' Controls are disabled first so nothing else can run while the prompt and creation are in
    ''' progress.
    ''' </summary>
    Private Sub btnCreateSystemRestore_Click(sender As Object, e As EventArgs) Handles btnCreateSystemRestore.Click

        ' Set the status to show restore point has been created
        tbStatusSystemRestore.Text = "Creating restore point - please wait"

        ' Change buttons until restore point has been created - freezing the app until creation done
        btnMountSystemRestore.Enabled = False
        btnListSystemRestore.Enabled = False
        btnListShadowCopy.Enabled = False
        btnCreateSystemRestore.Enabled = False
        btnDisableSystemRestore.Enabled = False
        btnEnableSystemRestore.Enabled = False
        btnRestoreSystemRestore.Enabled = False
        btnLaunchSystemProtection.Enabled = False
        btnDeleteSystemRestore.Enabled = False
        lvRestorePoints.Enabled = False

        ' InputBox returns an empty string both on Cancel and when OK is pressed with no text, and
        ' both cases are handled as a cancellation.
        Dim sDescription As String = InputBox("Enter a name for the restore point:", "Create Restore Point", "")

        If sDescription = "" Then
            tbStatusSystemRestore.Text = "Restore point creation cancelled by user."
            ' Re-enable the buttons
            btnMountSystemRestore.Enabled = True
            btnListSystemRestore.Enabled = True
            btnListShadowCopy.Enabled = True
            btnCreateSystemRestore.Enabled = True
            btnDisableSystemRestore.Enabled = True
            btnEnableSystemRestore.Enabled = True
            btnRestoreSystemRestore.Enabled = True
            btnLaunchSystemProtection.Enabled = True
            btnDeleteSystemRestore.Enabled = True
            lvRestorePoints.Enabled = True
        Else
            ' If no name for restore point is set then set a default name
            If String.IsNullOrWhiteSpace(sDescription) Then
                ' Only names made entirely of whitespace reach this point, since an empty name
                ' already returned; such a name is replaced with the default description.
                sDescription = "Manually created checkpoint"
            End If

            ' Edit registry values to allow multiple points in a 24hr period
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion\SystemRestore", "RPGlobalInterval", 0)
            ' Writing under HKEY_LOCAL_MACHINE requires an elevated process, and nothing here
            ' catches a failure; the values stay zero only until the fixed values are written back
            ' after the creation call.
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion\SystemRestore", "SystemRestorePointCreationFrequency", 0)

            ' The WMI moniker returns a late-bound object, so CreateRestorePoint is resolved by
            ' name at run time rather than checked at compile time.
            Dim oService As Object = GetObject("winmgmts:\\.\root\default:Systemrestore") 'connect to the root\default namespace

            ' Execute Create restore point workaround as there is no direct Managed code class for this
            If Not oService Is Nothing Then ' if was able to connect to WMI
                ' Type 7 is the code that the list shows as "System Checkpoint"; a return value of
                ' 0 means success and anything else gives the failure message.
                If oService.CreateRestorePoint(sDescription, 7, 100) = 0 Then ' System checkpoint restore point type
                    tbStatusSystemRestore.Text = "Restore Point created successfully"
                Else
                    tbStatusSystemRestore.Text = "Could not create restore point!"
                End If
            End If

            'reset registry values
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion\SystemRestore", "RPGlobalInterval", 86400)
            ' These fixed values are written back whatever the values were before the change.
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion\SystemRestore", "SystemRestorePointCreationFrequency", 1440)

            ' Blocks the UI thread for five seconds before the relist, so the window does not
            ' respond during that time.
            Threading.Thread.Sleep(5000)

            ' Re-enable the buttons
            btnMountSystemRestore.Enabled = True
            btnListSystemRestore.Enabled = True
            btnListShadowCopy.Enabled = True
            btnCreateSystemRestore.Enabled = True
            btnDisableSystemRestore.Enabled = True
            btnEnableSystemRestore.Enabled = True
            btnRestoreSystemRestore.Enabled = True
            btnLaunchSystemProtection.Enabled = True
            btnDeleteSystemRestore.Enabled = True
            lvRestorePoints.Enabled = True

            'Execute subroutine listing restore points
            btnListSystemRestore.PerformClick()

            'cal sub to calculte disk space
            GetDiskSpaceUsedByRestorePoints()

        End If
    End Sub

    ''' <summary>
    ''' Calls the WMI SystemRestore Enable method for the system drive; its return value is ignored,
    ''' and the button states come only from the registry check that follows.
    ''' </summary>
    Private Sub btnEnableSystemRestore_Click(sender As Object, e As EventArgs) Handles btnEnableSystemRestore.Click
        Dim scope As New ManagementScope("\\localhost\root\default")
        Dim path As New ManagementPath("SystemRestore")
        Dim options As New ObjectGetOptions()
        Dim management_obj As New ManagementClass(scope, path, options)
        ' The argument array holds only SystemDrive, for example "C:\".
        management_obj.InvokeMethod("Enable", New Object() {SystemDrive})

        'Check Restore state
        CheckSystemRestoreState()

    End Sub

    Private Sub btnDisableSystemRestore_Click(sender As Object, e As EventArgs) Handles btnDisableSystemRestore.Click
        Dim scope As New ManagementScope("\\localhost\root\default")
        Dim path As New ManagementPath("SystemRestore")
        Dim options As New ObjectGetOptions()
        Dim management_obj As New ManagementClass(scope, path, options)
        ' The Disable counterpart of Enable, using the same scope, class and drive argument.
        management_obj.InvokeMethod("Disable", New Object() {SystemDrive})

        'Check Restore state
        CheckSystemRestoreState()

    End Sub

    ''' <summary>
    ''' Rolls the machine back to the selected restore point through WMI and reboots immediately on
    ''' success; points labelled "Windows Backup" are refused, and any exception is shown as text in
    ''' the status box.
    ''' </summary>
    Private Sub btnRestoreSystemRestore_Click(sender As Object, e As EventArgs) Handles btnRestoreSystemRestore.Click
        Try
            Dim oService As Object
            ' The WMI object is fetched before the selection check, so a connection failure is
            ' reported even when no row is selected.
            oService = GetObject("winmgmts:\\.\root\default:Systemrestore")
            If (lvRestorePoints.SelectedItems.Count = 0) Then
                MessageBox.Show("You need to select a point in the list before you can restore it", "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            Else
                ' Check if the restorepoint tpye is windows backup, as it may delete / overwrite to get to the state of the backupset is created at which may cause data loss / unacceptable behaviour
                If lvRestorePoints.SelectedItems(0).SubItems(3).Text = "Windows Backup" Then
                    MessageBox.Show("Restoring from a Windows Backup restore point type is not possible as it may overwrite or delete data.", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
                ' The column 1 text is implicitly converted to Integer; text that cannot be
                ' converted throws, and the Catch below shows that exception in the status box.
                Dim sequenceNumber As Integer = lvRestorePoints.SelectedItems(0).SubItems(1).Text
                tbStatusSystemRestore.Text = "Restore in progress - computer will automatically reboot shortly"

                ' Restarts with no delay right after Restore has accepted the point (0).
                If oService.Restore(sequenceNumber) = 0 Then
                    ' Starts a restart with a zero-second delay, so the status text is visible
                    ' only briefly.
                    System.Diagnostics.Process.Start("shutdown", "-r -t 00")
                Else
                    tbStatusSystemRestore.Text = "Could not restore to restore point " & sequenceNumber
                End If
            End If
        Catch ex As Exception
            ' The full exception text, including the stack trace, goes into the read-only status
            ' box.
            tbStatusSystemRestore.Text = ex.ToString()
        End Try
    End Sub

    ''' <summary>
    ''' Reads RPSessionInterval and sets the state label and button enablement: a value of 1 means
    ''' Enabled, any other number means Disabled, and a missing value means Unknown with every
    ''' action enabled. btnLaunchSystemProtection is never changed here.
    ''' </summary>
    Public Sub CheckSystemRestoreState()
        Dim RegKey As Microsoft.Win32.RegistryKey
        ' The 64-bit view makes a 32-bit build read the native HKLM hive instead of the redirected
        ' WOW6432Node copy.
        RegKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
        Dim RegSubKey As Microsoft.Win32.RegistryKey = RegKey.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion\SystemRestore")
        Dim RegKeyValue As String = CType(RegSubKey.GetValue("RPSessionInterval"), String)
        RegSubKey.Close()
        RegKey.Close()

        If Not RegKeyValue Is Nothing Then
            ' The value is read as text and converted with CDbl, so a stored 1 gives Enabled and a
            ' stored 0 gives Disabled.
            If CDbl(RegKeyValue) = 1 Then
                lblSystemRestoreEnabledDisabled.Text = "Enabled"
                lblSystemRestoreEnabledDisabled.ForeColor = Color.Black
                ' Change buttons variables
                btnEnableSystemRestore.Enabled = False
                btnDisableSystemRestore.Enabled = True
                btnMountSystemRestore.Enabled = True
                btnListSystemRestore.Enabled = True
                btnListShadowCopy.Enabled = True
                btnCreateSystemRestore.Enabled = True
                btnRestoreSystemRestore.Enabled = True
                btnDeleteSystemRestore.Enabled = True
                lvRestorePoints.Enabled = True
            Else
                lblSystemRestoreEnabledDisabled.Text = "Disabled"
                lblSystemRestoreEnabledDisabled.ForeColor = Color.Red
                ' Change buttons variables
                btnEnableSystemRestore.Enabled = True
                btnDisableSystemRestore.Enabled = False
                btnMountSystemRestore.Enabled = False
                btnListSystemRestore.Enabled = False
                btnListShadowCopy.Enabled = False
                btnCreateSystemRestore.Enabled = False
                btnRestoreSystemRestore.Enabled = False
                btnDeleteSystemRestore.Enabled = False
                lvRestorePoints.Enabled = False
            End If
        Else
            ' With no value found, both Enable and Disable stay available so the user can pick
            ' either.
            lblSystemRestoreEnabledDisabled.Text = "Unknown"
            lblSystemRestoreEnabledDisabled.ForeColor = Color.Red
            ' Change buttons variables
            btnEnableSystemRestore.Enabled = True
            btnDisableSystemRestore.Enabled = True
            btnMountSystemRestore.Enabled = True
            btnListSystemRestore.Enabled = True
            btnListShadowCopy.Enabled = True
            btnCreateSystemRestore.Enabled = True
            btnRestoreSystemRestore.Enabled = True
            btnDeleteSystemRestore.Enabled = True
            lvRestorePoints.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Adds UsedSpace and MaxSpace over every Win32_ShadowStorage instance, so the labels show
    ''' totals across all volumes with shadow storage. A ManagementException sets both labels to
    ''' "Unknown"; other exceptions are not caught.
    ''' </summary>
    Public Sub GetDiskSpaceUsedByRestorePoints()
        ' Get the amount of disk space used by restore points
        Dim VSSSpaceUsed As Int64 = Nothing
        Dim VSSSpaceAllocated As Decimal = Nothing
        Try
            Dim objShadowStorage As New ManagementClass("Win32_ShadowStorage")
            Dim colShadowStorage As ManagementObjectCollection = objShadowStorage.GetInstances
            For Each oShadowStorage As Management.ManagementObject In colShadowStorage
                ' The WMI values go through ToString and then Convert, which turns the unsigned
                ' property values into Int64 and Decimal.
                VSSSpaceUsed = VSSSpaceUsed + Convert.ToInt64(oShadowStorage.GetPropertyValue("UsedSpace").ToString)
                VSSSpaceAllocated = VSSSpaceAllocated + Convert.ToDecimal(oShadowStorage.GetPropertyValue("MaxSpace").ToString)
            Next
            lblDiskSpaceUsedBySystemRestore.Text = ConvertBytes_Size(VSSSpaceUsed)
            lblMaxSpaceAvailableToSystemRestore.Text = ConvertBytes_Size(VSSSpaceAllocated)

        Catch ex As ManagementException
            lblDiskSpaceUsedBySystemRestore.Text = "Unknown"
            lblMaxSpaceAvailableToSystemRestore.Text = "Unknown"
        End Try
    End Sub

    ''' <summary>
    ''' Picks the unit by powers of 1024 and formats the quotient. 3000 bytes is 2.93 KB, shown as
    ''' "3 KB" with n0; 5368709120 bytes divided by 1073741824 is exactly 5, shown as "5.00 GB";
    ''' anything below 1024, negative values included, is shown in bytes.
    ''' </summary>
    Private Shared Function ConvertBytes_Size(ByVal bytes As Decimal) As String
        If bytes < 1024 Then
            ConvertBytes_Size = bytes.ToString("n1") & " Bytes"
        ElseIf (bytes < 1048576) Then
            ConvertBytes_Size = Decimal.Divide(bytes, 1024).ToString("n0") & " KB"
        ElseIf (bytes >= 1048576) AndAlso (bytes < 1073741824) Then
            ConvertBytes_Size = Decimal.Divide(bytes, 1048576).ToString("n1") & " MB"
        ElseIf (bytes >= 1073741824) AndAlso (bytes < 1099511627776) Then
            ConvertBytes_Size = Decimal.Divide(bytes, 1073741824).ToString("n2") & " GB"
        Else
            ConvertBytes_Size = Decimal.Divide(bytes, 1099511627776).ToString("n1") & " TB"
        End If

    End Function


    ''' <summary>
    ''' Compares two ListViewItems on one column, trying a numeric comparison, then a date
    ''' comparison, then an ordinal-culture string comparison; a descending order swaps the operands
    ''' instead of negating the result.
    ''' </summary>
    Public Class ListViewComparer : Implements IComparer

        ' Store the column number to test and the sort order.
        Dim m_ColumnNumber As Integer
        Dim m_SortOrder As SortOrder

        ' Initialize.
        Public Sub New(ByVal column_number As Integer, ByVal sort_order As SortOrder)
            ' Both settings are fixed at construction; the list handlers always create the
            ' comparer for column 0, descending.
            m_ColumnNumber = column_number
            m_SortOrder = sort_order
        End Sub

        ' Compare the items in the appropriate column for objects x and y.
        Public Function Compare(ByVal x As Object,
          ByVal y As Object) As Integer Implements IComparer.Compare

            ' Get the SubItems in each column..
            Dim item_x As ListViewItem = DirectCast(x, ListViewItem)
            Dim item_x_string As String
            ' An item with fewer subitems than the column index is compared as an empty string,
            ' which is neither numeric nor a date, so that pair falls through to the string
            ' comparison.
            If item_x.SubItems.Count > m_ColumnNumber Then
                item_x_string = item_x.SubItems(m_ColumnNumber).Text
            Else
                item_x_string = ""
            End If

            Dim item_y As ListViewItem = DirectCast(y, ListViewItem)
            Dim item_y_string As String
            If item_y.SubItems.Count > m_ColumnNumber Then
                item_y_string = item_y.SubItems(m_ColumnNumber).Text
            Else
                item_y_string = ""
            End If

            ' Check if the valeu is numeric
            If m_SortOrder = SortOrder.Ascending Then
                ' Both values must be numeric for the numeric branch; "10" and "9" then compare as
                ' 10 > 9, while as strings "10" would sort before "9". A mixed pair falls through
                ' to the date test, then to the string test.
                If IsNumeric(item_x_string) And IsNumeric(item_y_string) Then
                    ' Result is numeric

                    Return Val(item_x_string).CompareTo(Val(item_y_string))
                ElseIf IsDate(item_x_string) And IsDate(item_y_string) Then

                    ' Result is Date & Time
                    Return Date.Parse(item_x_string).CompareTo(Date.Parse(item_y_string))
                Else
                    ' Result is String
                    Return String.Compare(item_x_string, item_y_string)
                End If

            Else
                ' Swapping x and y reverses every branch. Date/time text in column 0 is not
                ' numeric but passes IsDate, so 12/1 orders after 5/1 chronologically rather than
                ' by its characters.
                If IsNumeric(item_x_string) And IsNumeric(item_y_string) Then
                    ' Result is numeric
                    Return Val(item_y_string).CompareTo(Val(item_x_string))
                ElseIf IsDate(item_x_string) And IsDate(item_y_string) Then
                    ' Result is Date & Time
                    Return Date.Parse(item_y_string).CompareTo(Date.Parse(item_x_string))
                Else
                    ' Result is String
                    Return String.Compare(item_y_string, item_x_string)
                End If
            End If
        End Function

    End Class

End Class
