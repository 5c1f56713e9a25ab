' Stand-in for the display program's plug-in interfaces (namespace LcdStudio.CoreInterfaces).
' The display program itself is not rebuilt: its host (here the example or a test) hands in the data service.
Namespace LcdStudio.CoreInterfaces

    Public Interface IDataService
        Sub RegisterVariable(group As String, name As String, path As String)
        Sub SetValue(name As String, value As Object)
    End Interface

    Public MustInherit Class AbstractDataPlugin
        ''' <summary>The group the display program files the plug-in's variables under.</summary>
        Public Property Group As String
        ''' <summary>How often, in milliseconds, the display program calls UpdateData.</summary>
        Public Property UpdateInterval As Integer
        Public MustOverride Sub RegisterData(ds As IDataService)
        Public MustOverride Sub UpdateData(ds As IDataService)
    End Class

End Namespace
