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
            Dim mapping As String = Environment.GetEnvironmentVariable("SCRIPTING_DRIVES")
            If mapping Is Nothing Then mapping = "C=/"
            For Each entry As String In mapping.Split(";"c)
                Dim parts() As String = entry.Split("="c, 2)
                If parts.Length = 2 AndAlso String.Equals(parts(0).Trim(), letter, StringComparison.OrdinalIgnoreCase) Then
                    Return New Drive(parts(1).Trim())
                End If
            Next
            Throw New IO.DriveNotFoundException("No drive " & letter)
        End Function
    End Class

    Public Class Drive
        Private ReadOnly path As String
        Private ReadOnly info As IO.DriveInfo

        Friend Sub New(path As String)
            Me.path = path
            info = New IO.DriveInfo(path)
        End Sub

        ''' <summary>A mapped path that does not exist is a drive that is not ready, like an empty CD drive.</summary>
        Public ReadOnly Property IsReady As Boolean
            Get
                Return IO.Directory.Exists(path) AndAlso info.IsReady
            End Get
        End Property

        Public ReadOnly Property TotalSize As Long
            Get
                Return info.TotalSize
            End Get
        End Property

        Public ReadOnly Property FreeSpace As Long
            Get
                Return info.AvailableFreeSpace
            End Get
        End Property

        Public ReadOnly Property DriveType As DriveTypeConst
            Get
                Select Case info.DriveType
                    Case IO.DriveType.Removable : Return DriveTypeConst.Removable
                    Case IO.DriveType.Fixed : Return DriveTypeConst.Fixed
                    Case IO.DriveType.Network : Return DriveTypeConst.Remote
                    Case IO.DriveType.CDRom : Return DriveTypeConst.CDRom
                    Case IO.DriveType.Ram : Return DriveTypeConst.RamDisk
                    Case Else : Return DriveTypeConst.UnknownType
                End Select
            End Get
        End Property

        Public ReadOnly Property FileSystem As String
            Get
                Return info.DriveFormat
            End Get
        End Property

        Public ReadOnly Property VolumeName As String
            Get
                Return info.VolumeLabel
            End Get
        End Property

        ''' <summary>The low 32 bits of the file system id (f_fsid, at byte 64 of struct statvfs on 64-bit Linux).</summary>
        Public ReadOnly Property SerialNumber As Integer
            Get
                Dim buffer(255) As Byte
                If statvfs(path, buffer) <> 0 Then Throw New IO.IOException("statvfs failed for " & path)
                Return BitConverter.ToInt32(buffer, 64)
            End Get
        End Property

        <Runtime.InteropServices.DllImport("libc", EntryPoint:="statvfs")>
        Private Shared Function statvfs(file As String, buffer As Byte()) As Integer
        End Function
    End Class

End Namespace
