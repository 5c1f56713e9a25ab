' Working replacement for the Windows Scripting runtime's drive objects (namespace Scripting), through System.IO.DriveInfo.
' Linux has no drive letters: SCRIPTING_DRIVES maps them to paths, e.g. "C=/;D=/dev/shm"; unset, C is "/".
Namespace Scripting

    Public Enum DriveTypeConst
        UnknownType = 0
        Removable = 1
        Fixed = 2
        Remote = 3
        CDRom = 4
        RamDisk = 5
    End Enum

    Public Class FileSystemObject
        ''' <summary>The drive mapped to the letter; throws for a letter that has no drive.</summary>
        Public Function Drives(letter As String) As Drive
            For Each entry As String In If(Environment.GetEnvironmentVariable("SCRIPTING_DRIVES"), "C=/").Split(";"c)
                Dim parts() As String = entry.Split("="c, 2)
                If parts.Length = 2 AndAlso parts(0).Trim() = letter Then Return New Drive(parts(1).Trim())
            Next
            Throw New IO.DriveNotFoundException("No drive " & letter)
        End Function
    End Class

    ''' <summary>A drive's values, read when it is made; a mapped path that does not exist is a drive not ready.</summary>
    Public Class Drive
        Public ReadOnly IsReady As Boolean
        Public ReadOnly TotalSize As Long
        Public ReadOnly FreeSpace As Long
        Public ReadOnly DriveType As DriveTypeConst
        Public ReadOnly FileSystem As String
        Public ReadOnly VolumeName As String
        Public ReadOnly SerialNumber As Integer

        Friend Sub New(path As String)
            Dim info As New IO.DriveInfo(path)
            IsReady = info.IsReady
            If Not IsReady Then Return
            TotalSize = info.TotalSize
            FreeSpace = info.AvailableFreeSpace
            ' DriveInfo's Unknown, NoRootDirectory, Removable, Fixed, Network, CDRom and Ram, in the runtime's values.
            DriveType = CType({0, 0, 1, 2, 3, 4, 5}(info.DriveType), DriveTypeConst)
            FileSystem = info.DriveFormat
            VolumeName = info.VolumeLabel
            ' The low 32 bits of the file system id (f_fsid, at byte 64 of struct statvfs on 64-bit Linux).
            Dim buffer(255) As Byte
            If statvfs(path, buffer) <> 0 Then Throw New IO.IOException("statvfs failed for " & path)
            SerialNumber = BitConverter.ToInt32(buffer, 64)
        End Sub

        <Runtime.InteropServices.DllImport("libc")>
        Private Shared Function statvfs(file As String, buffer As Byte()) As Integer
        End Function
    End Class

End Namespace
