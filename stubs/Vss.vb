' Stand-in for the AlphaVSS library (Volume Shadow Copy Service): only the members that Form1
' calls. Snapshots are the Win32_ShadowCopy instances of the stand-in machine. See README.md.
Imports System.Management

Namespace Alphaleonis.Win32.Vss

    Public Enum VssSnapshotContext
        All
    End Enum

    Public Class VssSnapshotProperties
        Public Property SnapshotId As Guid
        Public Property CreationTimestamp As DateTime
        Public Property SnapshotDeviceObject As String
        Public Property OriginalVolumeName As String
    End Class

    Public Interface IVssFactory
        Function CreateVssBackupComponents() As IVssBackupComponents
    End Interface

    Public Interface IVssBackupComponents
        Inherits IDisposable
        Sub InitializeForBackup(ByVal xml As String)
        Sub SetContext(ByVal context As VssSnapshotContext)
        Function QuerySnapshots() As IEnumerable(Of VssSnapshotProperties)
    End Interface

    Public Class VssFactoryProvider
        Public Shared ReadOnly Property [Default] As New VssFactoryProvider()

        Public Function GetVssFactory() As IVssFactory
            Return New VssBackupComponents()
        End Function
    End Class

    Friend Class VssBackupComponents
        Implements IVssFactory, IVssBackupComponents

        Public Function CreateVssBackupComponents() As IVssBackupComponents Implements IVssFactory.CreateVssBackupComponents
            Return Me
        End Function

        ''' <summary>
        ''' Empty here, as is SetContext; in AlphaVSS these set up the backup components and the
        ''' snapshot context that QuerySnapshots then lists.
        ''' </summary>
        Public Sub InitializeForBackup(ByVal xml As String) Implements IVssBackupComponents.InitializeForBackup
        End Sub

        Public Sub SetContext(ByVal context As VssSnapshotContext) Implements IVssBackupComponents.SetContext
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Public Function QuerySnapshots() As IEnumerable(Of VssSnapshotProperties) Implements IVssBackupComponents.QuerySnapshots
            Dim snapshots As New List(Of VssSnapshotProperties)
            For Each copy As ManagementObject In New ManagementClass("Win32_ShadowCopy").GetInstances()
                snapshots.Add(New VssSnapshotProperties With {
                    .SnapshotId = New Guid(CStr(copy("ID"))),
                    .CreationTimestamp = ManagementDateTimeConverter.ToDateTime(copy("InstallDate")),
                    .SnapshotDeviceObject = copy("DeviceObject"),
                    .OriginalVolumeName = copy("VolumeName")})
            Next
            Return snapshots
        End Function
    End Class

End Namespace
