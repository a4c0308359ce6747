Imports SysAdmin.WMI

''' <summary>
''' The WMI part against this machine.
''' </summary>
Public Class WmiTests

    <Fact>
    Public Sub GetPropertiesGivesOneItemPerName()
        Dim items = New WMI().GetProperties("localhost", "SELECT * FROM Win32_OperatingSystem", New ArrayList From {"CSName", "Caption"})
        ' The names must come back in the order given in the ArrayList, one item per name, so
        ' CSName sits at index 0.
        Assert.Equal(New String() {"CSName", "Caption"}, items.Select(Function(i) i.Name).ToArray)
        ' CSName is compared with the DNS host name, so the query must have run on this machine.
        Assert.Equal(System.Net.Dns.GetHostName(), items(0).Value)
    End Sub

    <Fact>
    Public Sub LoadValueReadsTheFirstInstance()
        Dim load As Long = New WMI().LoadValue("localhost", "Win32_Processor", "LoadPercentage")
        ' LoadPercentage is a percentage, so any reading from 0 to 100 passes.
        Assert.InRange(load, 0L, 100L)
    End Sub

    <Fact>
    Public Sub HardwareListsEachDiskAndWhereNarrows()
        Dim disks = New Hardware("localhost").Properties("Win32_LogicalDisk")
        Assert.NotEmpty(disks)
        ' Every disk's property list must hold a FreeSpace entry.
        Assert.All(disks, Sub(d) Assert.Contains(d, Function(p) p.Name = "FreeSpace"))
        Dim root = New WMI().GetProperties(".", "SELECT DeviceID FROM Win32_LogicalDisk WHERE DeviceID = '/'", New ArrayList From {"DeviceID"})
        Assert.Equal("/", root.Single.Value)
    End Sub

    <Fact>
    Public Sub AnotherComputerFails()
        ' Any exception type passes; the test checks only that something throws.
        Assert.ThrowsAny(Of Exception)(Function() New Hardware("no-such-computer").Properties("Win32_Processor"))
    End Sub

End Class
