' Example host: does the display program's part for the plug-in, and no more. Its data service prints each
' variable registered and each value set; it calls RegisterData once, then UpdateData every UpdateInterval ms.
Module Program

    Private Class PrintingDataService
        Implements IDataService

        Public Sub RegisterVariable(group As String, name As String, path As String) Implements IDataService.RegisterVariable
            Console.WriteLine("registered " & path)
        End Sub

        Public Sub SetValue(name As String, value As Object) Implements IDataService.SetValue
            Console.WriteLine($"{name} = {value}")
        End Sub
    End Class

    Sub Main()
        Dim plugin As New DiskInfo.Plugin
        Dim ds As New PrintingDataService
        plugin.RegisterData(ds)
        Do
            plugin.UpdateData(ds)
            Threading.Thread.Sleep(plugin.UpdateInterval)
        Loop
    End Sub

End Module
