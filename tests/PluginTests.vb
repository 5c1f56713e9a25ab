' One class, since every test sets SCRIPTING_DRIVES for the Scripting stand-in.
Public Class PluginTests

    Private Class RecordingDataService
        Implements IDataService
        Public ReadOnly Names As New List(Of String)
        Public ReadOnly Values As New Dictionary(Of String, Object)

        Public Sub RegisterVariable(group As String, name As String, path As String) Implements IDataService.RegisterVariable
            Names.Add(name)
        End Sub

        Public Sub SetValue(name As String, value As Object) Implements IDataService.SetValue
            Values(name) = value
        End Sub
    End Class

    Private Const Missing As String = "/nonexistent-drive-for-tests"
    Private ReadOnly root As New IO.DriveInfo("/")
    Private ReadOnly shm As New IO.DriveInfo("/dev/shm")
    Private ReadOnly ds As New RecordingDataService
    Private ReadOnly plugin As New DiskInfo.Plugin

    Public Sub New()
        Environment.SetEnvironmentVariable("SCRIPTING_DRIVES", "C=/;D=/dev/shm;E=" & Missing)
    End Sub

    ' Free space may move a little between the plug-in's reading and the test's.
    Private Shared Sub AssertNear(expected As Double, actual As Object)
        Assert.InRange(CDbl(actual), expected - 100000000.0, expected + 100000000.0)
    End Sub

    <Fact>
    Public Sub RegistersOverallVariablesAndSevenForEachDrivePresent()
        plugin.RegisterData(ds)
        Assert.Equal(27, ds.Names.Count)
        For Each letter As String In {"C", "D", "E"}
            Assert.Equal(7, ds.Names.Where(Function(n) n.StartsWith("DiskInfo." & letter & "Drive.")).Count())
        Next
        Assert.Contains("DiskInfo.OverallTotalSpace", ds.Names)
        Assert.Equal(3000, plugin.UpdateInterval)
    End Sub

    <Fact>
    Public Sub PublishesTotalsOfReadyDrivesAsStrings()
        plugin.RegisterData(ds)
        plugin.UpdateData(ds)
        Assert.Equal(Of Object)(CStr(CDbl(root.TotalSize + shm.TotalSize)), ds.Values("DiskInfo.OverallTotalSpace"))
        AssertNear(root.AvailableFreeSpace + shm.AvailableFreeSpace, ds.Values("DiskInfo.OverallFreeSpace"))
        Assert.Equal(Of Object)(CStr(CDbl(root.TotalSize)), ds.Values("DiskInfo.HardDriveTotalSpace"))
        AssertNear(root.AvailableFreeSpace, ds.Values("DiskInfo.HardDriveFreeSpace"))
        Assert.IsType(Of String)(ds.Values("DiskInfo.HardDriveFreeSpace"))
        Assert.Equal(Of Object)("0", ds.Values("DiskInfo.NetworkDriveTotalSpace"))
        Assert.Equal(Of Object)("0", ds.Values("DiskInfo.NetworkDriveFreeSpace"))
    End Sub

    <Fact>
    Public Sub PublishesEachDriveAndResetsOneNotReady()
        plugin.RegisterData(ds)
        plugin.UpdateData(ds)
        Dim v As Dictionary(Of String, Object) = ds.Values
        For Each drive In {("C", root), ("D", shm)}
            Dim prefix As String = "DiskInfo." & drive.Item1 & "Drive."
            Assert.Equal(Of Object)(True, v(prefix & "IsReady"))
            Assert.Equal(Of Object)(drive.Item2.TotalSize, v(prefix & "TotalSpace"))
            AssertNear(drive.Item2.AvailableFreeSpace, v(prefix & "FreeSpace"))
            Assert.Equal(Of Object)(drive.Item2.DriveFormat, v(prefix & "FileSystem"))
            Assert.Equal(Of Object)(drive.Item2.VolumeLabel, v(prefix & "VolumeName"))
        Next
        Assert.Equal(Of Object)(Scripting.DriveTypeConst.Fixed, v("DiskInfo.CDrive.DriveType"))
        Assert.Equal(Of Object)(Scripting.DriveTypeConst.RamDisk, v("DiskInfo.DDrive.DriveType"))
        Assert.NotEqual(Of Object)(v("DiskInfo.CDrive.SerialNumber"), v("DiskInfo.DDrive.SerialNumber"))
        Assert.Equal(Of Object)(False, v("DiskInfo.EDrive.IsReady"))
        For Each name In {"TotalSpace", "FreeSpace", "DriveType", "FileSystem", "SerialNumber", "VolumeName"}
            Assert.True(v.ContainsKey("DiskInfo.EDrive." & name))
            Assert.Null(v("DiskInfo.EDrive." & name))
        Next
    End Sub

    <Fact>
    Public Sub DriveMappedAfterRegistrationCountsInTotalsOnly()
        Environment.SetEnvironmentVariable("SCRIPTING_DRIVES", "C=/")
        plugin.RegisterData(ds)
        Environment.SetEnvironmentVariable("SCRIPTING_DRIVES", "C=/;D=/dev/shm")
        plugin.UpdateData(ds)
        Assert.Equal(Of Object)(CStr(CDbl(root.TotalSize + shm.TotalSize)), ds.Values("DiskInfo.OverallTotalSpace"))
        Assert.DoesNotContain(ds.Values.Keys, Function(n) n.StartsWith("DiskInfo.DDrive."))
    End Sub

End Class
