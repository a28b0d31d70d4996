' Stand-in for System.Management (WMI) on a machine without Windows: only the members that
' Form1 calls. Instances are files in the stand-in machine folder named by STANDIN_MACHINE,
' wmi/<namespace>/<Class>/<key>, one "Name=Value" line per property. See README.md.
Imports System.Collections
Imports System.Globalization
Imports System.IO

Namespace System.Management

    Public Class ManagementException
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class ManagementScope
        Friend ReadOnly NameSpacePath As String

        ' path: "\\server\root\namespace"; the server part is ignored.
        Public Sub New(ByVal path As String)
            Dim trimmed As String = path.TrimStart("\"c)
            NameSpacePath = If(path.StartsWith("\\"), trimmed.Substring(trimmed.IndexOf("\"c) + 1), trimmed)
        End Sub
    End Class

    Public Class ManagementPath
        Friend ReadOnly Path As String

        Public Sub New(ByVal path As String)
            Me.Path = path
        End Sub
    End Class

    Public Class ObjectGetOptions
    End Class

    Public Class PropertyData
        Public ReadOnly Property Value As Object

        Friend Sub New(ByVal value As Object)
            Me.Value = value
        End Sub
    End Class

    Public Class PropertyDataCollection
        Private ReadOnly owner As ManagementBaseObject

        Friend Sub New(ByVal owner As ManagementBaseObject)
            Me.owner = owner
        End Sub

        Default Public ReadOnly Property Item(ByVal propertyName As String) As PropertyData
            Get
                Return New PropertyData(owner.GetPropertyValue(propertyName))
            End Get
        End Property
    End Class

    Public Class ManagementBaseObject
        Friend ReadOnly Values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
            Get
                Return GetPropertyValue(propertyName)
            End Get
        End Property

        Public ReadOnly Property Properties As PropertyDataCollection
            Get
                Return New PropertyDataCollection(Me)
            End Get
        End Property

        Public Function GetPropertyValue(ByVal propertyName As String) As Object
            If Not Values.ContainsKey(propertyName) Then Throw New ManagementException("Not found: " & propertyName)
            Return Values(propertyName)
        End Function
    End Class

    Public Class ManagementObject
        Inherits ManagementBaseObject
    End Class

    Public Class ManagementObjectCollection
        Implements IEnumerable

        Private ReadOnly items As New List(Of ManagementObject)

        Friend Sub New(ByVal folder As String)
            For Each file As String In Directory.GetFiles(folder)
                Dim instance As New ManagementObject()
                For Each line As String In IO.File.ReadAllLines(file)
                    Dim equals As Integer = line.IndexOf("="c)
                    ' Each value is kept as the text after the first =, so every property comes
                    ' back as a String, whereas WMI returns typed values such as UInt32 or UInt64
                    ' numbers.
                    If equals > 0 Then instance.Values(line.Substring(0, equals)) = line.Substring(equals + 1)
                Next
                items.Add(instance)
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return items.GetEnumerator()
        End Function
    End Class

    Public Class ManagementClass
        Inherits ManagementObject

        Private ReadOnly nameSpacePath As String
        Private ReadOnly className As String

        ' path: "Class" in root\cimv2, or "root\namespace:Class".
        Public Sub New(ByVal path As String)
            Dim colon As Integer = path.LastIndexOf(":"c)
            nameSpacePath = If(colon < 0, "root\cimv2", path.Substring(0, colon))
            className = path.Substring(colon + 1)
        End Sub

        Public Sub New(ByVal scope As ManagementScope, ByVal path As ManagementPath, ByVal options As ObjectGetOptions)
            Me.New(scope.NameSpacePath & ":" & path.Path)
        End Sub

        Public Function GetInstances() As ManagementObjectCollection
            Return New ManagementObjectCollection(WmiFolder(nameSpacePath, className))
        End Function

        ' Hands the call to the class's provider, as WMI does.
        Public Function InvokeMethod(ByVal methodName As String, ByVal args As Object()) As Object
            Return CallByName(WindowsStandIn.Machine.Provider(className), methodName, CallType.Method, args)
        End Function

        ' The folder of a class's instances; names match case-insensitively, as in WMI.
        Friend Shared Function WmiFolder(ByVal nameSpacePath As String, ByVal className As String) As String
            Dim folder As String = WindowsStandIn.Machine.Find("wmi\" & nameSpacePath & "\" & className)
            If Not Directory.Exists(folder) Then Throw New ManagementException("Invalid class " & nameSpacePath & ":" & className)
            Return folder
        End Function
    End Class

    Public Class ManagementObjectSearcher
        Private ReadOnly className As String

        ' Only "SELECT * FROM Class" queries on root\cimv2.
        Public Sub New(ByVal queryString As String)
            Dim words As String() = queryString.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            ' Only the word after FROM is used: a WHERE clause, a property list and any namespace
            ' are not applied, unlike WMI, which filters and narrows the instances a query
            ' returns.
            className = words(Array.FindIndex(words, Function(w) w.Equals("FROM", StringComparison.OrdinalIgnoreCase)) + 1)
        End Sub

        Public Function [Get]() As ManagementObjectCollection
            Return New ManagementClass(className).GetInstances()
        End Function
    End Class

    Public NotInheritable Class ManagementDateTimeConverter
        Private Sub New()
        End Sub

        ' DMTF text, yyyymmddHHMMSS.mmmmmm+UUU (UUU: minutes from UTC), to local time.
        Public Shared Function ToDateTime(ByVal dmtfDate As String) As DateTime
            Dim utc As DateTime = DateTime.ParseExact(dmtfDate.Substring(0, 21), "yyyyMMddHHmmss.ffffff", CultureInfo.InvariantCulture)
            Dim offset As Integer = Integer.Parse(dmtfDate.Substring(22), CultureInfo.InvariantCulture)
            If dmtfDate(21) = "-"c Then offset = -offset
            Return DateTime.SpecifyKind(utc.AddMinutes(-offset), DateTimeKind.Utc).ToLocalTime()
        End Function
    End Class

End Namespace
