' Publishes disk space figures for drive letters C to Z to an IDataService. RegisterData runs
' first: it declares six overall totals and, for each letter the FileSystemObject can resolve at
' that moment, seven per-drive variables, recording success in isreg. UpdateData then rereads
' every letter, adds ready drives into overall, fixed-drive and network-drive sums, and sets
' per-drive values only for letters flagged in isreg. The isreg array is the only state the two
' methods share, so RegisterData must run before UpdateData for any per-drive value to be set.
Imports LcdStudio.CoreInterfaces

Public Class Plugin
    Inherits AbstractDataPlugin

    ''' <summary>
    ''' Indexed by the loop counter, so 2 means C and 25 means Z; entries 0, 1 and 26 are never set.
    ''' A True entry means that letter's seven per-drive variables were registered.
    ''' </summary>
    Dim isreg(26) As Boolean
    Public Overrides Sub RegisterData(ByVal ds As IDataService)
        ds.RegisterVariable(Group, "DiskInfo.OverallTotalSpace", "DiskInfo\OverallTotalSpace")
        ds.RegisterVariable(Group, "DiskInfo.OverallFreeSpace", "DiskInfo\OverallFreeSpace")
        ds.RegisterVariable(Group, "DiskInfo.HardDriveTotalSpace", "DiskInfo\HardDriveTotalSpace")
        ds.RegisterVariable(Group, "DiskInfo.HardDriveFreeSpace", "DiskInfo\HardDriveFreeSpace")
        ds.RegisterVariable(Group, "DiskInfo.NetworkDriveTotalSpace", "DiskInfo\NetworkDriveTotalSpace")
        ds.RegisterVariable(Group, "DiskInfo.NetworkDriveFreeSpace", "DiskInfo\NetworkDriveFreeSpace")

        Dim counter As Integer
        Dim m_FSO As New Scripting.FileSystemObject
        Dim drv As Scripting.Drive
        ' Counter 2 gives Chr(67), the letter C, and 25 gives Z, so A and B are skipped. The
        ' Drives lookup acts only as a probe: it throws for a letter with no drive, which skips
        ' that letter's variables and leaves its isreg entry False.
        For counter = 2 To 25
            Try
                drv = m_FSO.Drives(CStr(Chr(65 + counter)))
                ds.RegisterVariable(Group, "DiskInfo." + Chr(65 + counter) + "Drive.IsReady", "DiskInfo\" + Chr(65 + counter) + "Drive\IsReady")
                ds.RegisterVariable(Group, "DiskInfo." + Chr(65 + counter) + "Drive.TotalSpace", "DiskInfo\" + Chr(65 + counter) + "Drive\TotalSpace")
                ds.RegisterVariable(Group, "DiskInfo." + Chr(65 + counter) + "Drive.FreeSpace", "DiskInfo\" + Chr(65 + counter) + "Drive\FreeSpace")
                ds.RegisterVariable(Group, "DiskInfo." + Chr(65 + counter) + "Drive.DriveType", "DiskInfo\" + Chr(65 + counter) + "Drive\DriveType")
                ds.RegisterVariable(Group, "DiskInfo." + Chr(65 + counter) + "Drive.FileSystem", "DiskInfo\" + Chr(65 + counter) + "Drive\FileSystem")
                ds.RegisterVariable(Group, "DiskInfo." + Chr(65 + counter) + "Drive.SerialNumber", "DiskInfo\" + Chr(65 + counter) + "Drive\SerialNumber")
                ds.RegisterVariable(Group, "DiskInfo." + Chr(65 + counter) + "Drive.VolumeName", "DiskInfo\" + Chr(65 + counter) + "Drive\VolumeName")
                ' Set only after all seven registrations succeed; if one throws midway, the
                ' earlier ones stay registered but the letter is treated as unregistered from then
                ' on.
                isreg(counter) = True
            Catch ex As Exception

            End Try
        Next counter

        UpdateInterval = 3000
    End Sub

    ''' <summary>
    ''' The sums are locals, so each call starts them at zero; with no ready drive, all six overall
    ''' values are published as "0".
    ''' </summary>
    Public Overrides Sub UpdateData(ByVal ds As IDataService)
        Dim counter As Integer
        Dim m_FSO As New Scripting.FileSystemObject
        Dim drv As Scripting.Drive
        Dim totalnet As Double
        Dim freenet As Double
        Dim totalhard As Double
        Dim freehard As Double
        Dim free As Double
        Dim total As Double
        ' Every letter is rechecked on each call, so a drive attached after RegisterData still
        ' counts toward the totals, though it has no registered variables of its own.
        For counter = 2 To 25
            ' If a property read throws after the sums were added, those amounts stay in the
            ' totals and the remaining SetValue calls for that letter are skipped; the loop goes
            ' on to the next letter.
            Try
                ' Drives() throws for a letter with no drive; one that is gone, such as an unplugged
                ' stick, is left Nothing and reset below like a drive that is not ready.
                drv = Nothing
                Try
                    drv = m_FSO.Drives(CStr(Chr(65 + counter)))
                Catch ex As Exception

                End Try
                ' A ready drive of any type, such as removable or CD-ROM, goes into the overall
                ' sums, and only Fixed and Remote drives also go into the hard and network sums.
                ' Example: a 500 GB fixed C and a 100 GB network Z give overall 600 GB, hard 500
                ' GB and network 100 GB.
                If drv IsNot Nothing AndAlso drv.IsReady Then
                    total = total + CDbl(drv.TotalSize)
                    free = free + CDbl(drv.FreeSpace)
                    If drv.DriveType = Scripting.DriveTypeConst.Fixed Then
                        totalhard = totalhard + CDbl(drv.TotalSize)
                        freehard = freehard + CDbl(drv.FreeSpace)
                    End If
                    If drv.DriveType = Scripting.DriveTypeConst.Remote Then
                        totalnet = totalnet + CDbl(drv.TotalSize)
                        freenet = freenet + CDbl(drv.FreeSpace)
                    End If
                    ' Per-drive values are passed as the Drive returns them, while the totals are
                    ' converted to strings.
                    If isreg(counter) Then
                        ds.SetValue("DiskInfo." + Chr(65 + counter) + "Drive.IsReady", drv.IsReady)
                        ds.SetValue("DiskInfo." + Chr(65 + counter) + "Drive.TotalSpace", drv.TotalSize)
                        ds.SetValue("DiskInfo." + Chr(65 + counter) + "Drive.FreeSpace", drv.FreeSpace)
                        ds.SetValue("DiskInfo." + Chr(65 + counter) + "Drive.DriveType", drv.DriveType)
                        ds.SetValue("DiskInfo." + Chr(65 + counter) + "Drive.FileSystem", drv.FileSystem)
                        ds.SetValue("DiskInfo." + Chr(65 + counter) + "Drive.SerialNumber", drv.SerialNumber)
                        ds.SetValue("DiskInfo." + Chr(65 + counter) + "Drive.VolumeName", drv.VolumeName)
                    End If
                Else
                    ' A drive that is not ready or gone has its values reset, so the display does not keep
                    ' the last values it had while ready.
                    If isreg(counter) Then
                        ds.SetValue("DiskInfo." + Chr(65 + counter) + "Drive.IsReady", False)
                        ds.SetValue("DiskInfo." + Chr(65 + counter) + "Drive.TotalSpace", Nothing)
                        ds.SetValue("DiskInfo." + Chr(65 + counter) + "Drive.FreeSpace", Nothing)
                        ds.SetValue("DiskInfo." + Chr(65 + counter) + "Drive.DriveType", Nothing)
                        ds.SetValue("DiskInfo." + Chr(65 + counter) + "Drive.FileSystem", Nothing)
                        ds.SetValue("DiskInfo." + Chr(65 + counter) + "Drive.SerialNumber", Nothing)
                        ds.SetValue("DiskInfo." + Chr(65 + counter) + "Drive.VolumeName", Nothing)
                    End If
                End If
            Catch ex As Exception

            End Try
        Next counter
        ' The sums are Doubles built with CDbl and are published as text through CStr.
        ds.SetValue("DiskInfo.OverallTotalSpace", CStr(total))
        ds.SetValue("DiskInfo.OverallFreeSpace", CStr(free))
        ds.SetValue("DiskInfo.HardDriveTotalSpace", CStr(totalhard))
        ds.SetValue("DiskInfo.HardDriveFreeSpace", CStr(freehard))
        ds.SetValue("DiskInfo.NetworkDriveTotalSpace", CStr(totalnet))
        ds.SetValue("DiskInfo.NetworkDriveFreeSpace", CStr(freenet))
    End Sub

End Class
