' One class, since every test sets SCRIPTING_DRIVES; it records what the plug-in hands the data service.
Public Class PluginTests
    Implements IDataService

    ''' <summary>
    ''' xUnit makes a new instance for each test, so this list and the dictionary below start empty
    ''' in every test; duplicates are kept, so the counts reflect every RegisterVariable call.
    ''' </summary>
    Private ReadOnly names As New List(Of String)
    ''' <summary>
    ''' Only the last value set for a name is kept, so a second UpdateData overwrites the first.
    ''' </summary>
    Private ReadOnly values As New Dictionary(Of String, Object)
    Private ReadOnly plugin As New DiskInfo.Plugin
    ''' <summary>
    ''' The test reads these drives itself and compares them with what the plug-in publishes through
    ''' the Scripting drives, which read the same DriveInfo values.
    ''' </summary>
    Private ReadOnly root As New IO.DriveInfo("/"), shm As New IO.DriveInfo("/dev/shm")

    Public Sub RegisterVariable(group As String, name As String, path As String) Implements IDataService.RegisterVariable
        names.Add(name)
    End Sub

    Public Sub SetValue(name As String, value As Object) Implements IDataService.SetValue
        values(name) = value
    End Sub

    ''' <summary>
    ''' The variable must be set before RegisterData, because the Scripting stub reads
    ''' SCRIPTING_DRIVES on each Drives call.
    ''' </summary>
    Private Sub Register(drives As String)
        Environment.SetEnvironmentVariable("SCRIPTING_DRIVES", drives)
        plugin.RegisterData(Me)
    End Sub

    ' Free space may move a little between the plug-in's reading and the test's.
    Private Shared Sub AssertNear(expected As Long, actual As Object)
        ' The range is 100 MB either way, and CDbl accepts both string and Long values: an
        ' expected 5,000,000,000 passes from 4.9e9 to 5.1e9.
        Assert.InRange(CDbl(actual), expected - 100000000.0, expected + 100000000.0)
    End Sub

    <Fact>
    Public Sub RegistersOverallVariablesAndSevenForEachDrivePresent()
        Register("C=/;D=/dev/shm;E=/nonexistent")
        ' There are 7 variables for each of the three mapped letters, the missing E included,
        ' which makes 21; the other 6 names account for the rest of the 27.
        Assert.Equal(27, names.Count)
        For Each letter As String In {"C", "D", "E"}
            Assert.Equal(7, names.Where(Function(n) n.StartsWith("DiskInfo." & letter & "Drive.")).Count())
        Next
        Assert.Equal(3000, plugin.UpdateInterval)
    End Sub

    <Fact>
    Public Sub PublishesTotalsOfReadyDrivesAsStrings()
        Register("C=/;D=/dev/shm;E=/nonexistent")
        plugin.UpdateData(Me)
        ' The totals arrive as strings of a Double sum, and E, which is not ready, adds nothing to
        ' them.
        Assert.Equal(Of Object)(CStr(CDbl(root.TotalSize + shm.TotalSize)), values("DiskInfo.OverallTotalSpace"))
        AssertNear(root.AvailableFreeSpace + shm.AvailableFreeSpace, values("DiskInfo.OverallFreeSpace"))
        Assert.Equal(Of Object)(CStr(CDbl(root.TotalSize)), values("DiskInfo.HardDriveTotalSpace"))
        AssertNear(root.AvailableFreeSpace, values("DiskInfo.HardDriveFreeSpace"))
        ' "0" is expected, since none of the mapped drives is of the Remote type.
        Assert.Equal(Of Object)("0", values("DiskInfo.NetworkDriveTotalSpace"))
        Assert.Equal(Of Object)("0", values("DiskInfo.NetworkDriveFreeSpace"))
    End Sub

    <Fact>
    Public Sub PublishesEachDriveAndResetsOneNotReady()
        Register("C=/;D=/dev/shm;E=/nonexistent")
        plugin.UpdateData(Me)
        For Each drive In {("C", root), ("D", shm)}
            Dim prefix As String = "DiskInfo." & drive.Item1 & "Drive."
            Assert.Equal(Of Object)(True, values(prefix & "IsReady"))
            ' Per-drive sizes are compared as the raw Long, unlike the string totals.
            Assert.Equal(Of Object)(drive.Item2.TotalSize, values(prefix & "TotalSpace"))
            AssertNear(drive.Item2.AvailableFreeSpace, values(prefix & "FreeSpace"))
            Assert.Equal(Of Object)(drive.Item2.DriveFormat, values(prefix & "FileSystem"))
            Assert.Equal(Of Object)(drive.Item2.VolumeLabel, values(prefix & "VolumeName"))
        Next
        ' Through the stub's type table, "/" gives Fixed, and /dev/shm, a Ram drive to DriveInfo,
        ' gives RamDisk.
        Assert.Equal(Of Object)(Scripting.DriveTypeConst.Fixed, values("DiskInfo.CDrive.DriveType"))
        Assert.Equal(Of Object)(Scripting.DriveTypeConst.RamDisk, values("DiskInfo.DDrive.DriveType"))
        Assert.NotEqual(Of Object)(values("DiskInfo.CDrive.SerialNumber"), values("DiskInfo.DDrive.SerialNumber"))
        Assert.Equal(Of Object)(False, values("DiskInfo.EDrive.IsReady"))
        ' IsReady is the seventh value, and the other six are reset to Nothing.
        Assert.Equal(6, values.Where(Function(p) p.Key.StartsWith("DiskInfo.EDrive.") AndAlso p.Value Is Nothing).Count())
        ' A drive that is gone, such as an unplugged stick, is reset too.
        Environment.SetEnvironmentVariable("SCRIPTING_DRIVES", "C=/;E=/nonexistent")
        plugin.UpdateData(Me)
        Assert.Equal(Of Object)(False, values("DiskInfo.DDrive.IsReady"))
        Assert.Equal(6, values.Where(Function(p) p.Key.StartsWith("DiskInfo.DDrive.") AndAlso p.Value Is Nothing).Count())
    End Sub

    <Fact>
    Public Sub DriveMappedAfterRegistrationCountsInTotalsOnly()
        Register("C=/")
        Environment.SetEnvironmentVariable("SCRIPTING_DRIVES", "C=/;D=/dev/shm")
        plugin.UpdateData(Me)
        Assert.Equal(Of Object)(CStr(CDbl(root.TotalSize + shm.TotalSize)), values("DiskInfo.OverallTotalSpace"))
        ' D's variables were never registered, so no values are set for them.
        Assert.DoesNotContain(values.Keys, Function(n) n.StartsWith("DiskInfo.DDrive."))
    End Sub

End Class
