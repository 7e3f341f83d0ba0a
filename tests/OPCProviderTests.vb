Imports System.Collections.Generic
Imports RemoteOPCProvider
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The remote item provider through its connection object, as the program and its clients use it.
''' </summary>
Public Class OPCProviderTests

    ''' <summary>
    ''' ReadValue answers "v" plus the handle, so the value lists show which handle each item uses.
    ''' Handle 2 alone reports BAD quality, and every write is recorded.
    ''' </summary>
    Private Class TestDevice
        Implements OPCDeviceInterface
        Public Writes As New List(Of String)
        Public Function ReadValue(ByVal Handle As Long) As Object Implements OPCDeviceInterface.ReadValue
            Return "v" & Handle
        End Function
        Public Function GetQuality(ByVal Handle As Long) As Short Implements OPCDeviceInterface.GetQuality
            Return CShort(If(Handle = 2, clsOPCItem.OPCQuality.BAD, clsOPCItem.OPCQuality.GOOD))
        End Function
        Public Function WriteValue(ByVal Handle As Long, ByVal Value As Object) As Boolean Implements OPCDeviceInterface.WriteValue
            Writes.Add(Handle & "=" & Value)
            Return True
        End Function
    End Class

    ''' <summary>
    ''' Shutting down the provider first means each test starts with no items. The connection
    ''' returned afterwards has a ConnCount of 1.
    ''' </summary>
    Private Function NewConnection() As clsOPCConnection
        Dim conn As New clsOPCConnection
        conn.ShutdownProvider()
        Return New clsOPCConnection
    End Function

    <Fact>
    Public Sub AddingReplacingAndRemovingKeepTheOrder()
        Dim conn = NewConnection()
        Dim dev As New TestDevice
        For i = 1 To 4
            conn.Provider.AddItem("I" & i, i, clsOPCItem.OPCAccess.READABLE, dev)
        Next
        ' Adding an existing name replaces that item in place: the count stays 4 and I2 now reads
        ' through handle 20.
        conn.Provider.AddItem("I2", 20, clsOPCItem.OPCAccess.READWRITEABLE, dev)
        Assert.Equal(4, conn.GetProviderItemCount())
        Assert.Equal("I1|I2|I3|I4|", conn.GetProviderItemNames())
        Assert.Equal("v1|v20|v3|v4|", conn.GetProviderItemValues())
        conn.Provider.RemoveItem("I2")
        ' Removing an unknown name does nothing.
        conn.Provider.RemoveItem("nothing")
        Assert.Equal("I1|I3|I4|", conn.GetProviderItemNames())
    End Sub

    <Fact>
    Public Sub ListsLineUpEntryByEntry()
        Dim conn = NewConnection()
        Dim dev As New TestDevice
        conn.Provider.AddItem("A", 1, clsOPCItem.OPCAccess.READWRITEABLE, dev)
        conn.Provider.AddItem("B", 2, clsOPCItem.OPCAccess.READABLE, dev)
        Assert.Equal("A|B|", conn.GetProviderItemNames())
        Assert.Equal("v1|v2|", conn.GetProviderItemValues())
        ' READWRITEABLE appears as 3 and READABLE as 1.
        Assert.Equal("3|1|", conn.GetProviderItemAccess())
        ' GOOD appears as 192, and handle 2's BAD as 0.
        Assert.Equal("192|0|", conn.GetProviderItemQuality())
    End Sub

    <Fact>
    Public Sub WritesReachTheDeviceOnlyForWriteableItemsInRange()
        Dim conn = NewConnection()
        Dim dev As New TestDevice
        conn.Provider.AddItem("RO", 1, clsOPCItem.OPCAccess.READABLE, dev)
        conn.Provider.AddItem("WO", 2, clsOPCItem.OPCAccess.WRITEABLE, dev)
        conn.Provider.AddItem("RW", 3, clsOPCItem.OPCAccess.READWRITEABLE, dev)
        ' With three items, indices -1 and 3 are out of range and index 0 is read-only, so only
        ' handles 2 and 3 are written.
        For i = -1 To 3
            conn.SetProviderItemValue(i, 7)
        Next
        Assert.Equal(New String() {"2=7", "3=7"}, dev.Writes.ToArray())
    End Sub

    <Fact>
    Public Sub ShutdownLeavesTheNextConnectionAnEmptyProvider()
        Dim conn = NewConnection()
        conn.Provider.AddItem("A", 1, clsOPCItem.OPCAccess.READABLE, New TestDevice)
        ' ShutdownProvider is expected to empty the provider even with a client registered. A new
        ' connection afterwards sees no items and a count of 1.
        conn.RegsiterClient()
        conn.ShutdownProvider()
        Assert.Equal(0, conn.GetProviderItemCount())
        Assert.Equal("", conn.GetProviderItemNames())
        Dim conn2 As New clsOPCConnection
        Assert.Equal(0, conn2.GetProviderItemCount())
        Assert.Equal(1, conn2.ConnCount)
    End Sub

    <Fact>
    Public Sub RegisteringClientsMovesConnCount()
        Dim conn = NewConnection()
        conn.RegsiterClient()
        conn.RegsiterClient()
        ' The count starts at 1, so two registrations give 3. Three unregistrations bring it back
        ' to 1, not 0.
        Assert.Equal(3, conn.ConnCount)
        conn.UnRegisterClient()
        conn.UnRegisterClient()
        conn.UnRegisterClient()
        Assert.Equal(1, conn.ConnCount)
    End Sub

End Class
