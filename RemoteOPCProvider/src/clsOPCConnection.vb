''' <summary>
''' Gives remote clients access to one provider shared by all of them through module-level fields,
''' so every connection sees the same items. Constructing a connection creates the provider if none
''' exists and counts the connection, and Dispose takes that count back once. The Get functions walk
''' the provider's items by index and join one field per item into a pipe-delimited string.
''' SetProviderItemValue sends a set point to one item chosen by index.
''' </summary>
Public Class clsOPCConnection
    Inherits MarshalByRefObject
    Implements IDisposable

    Public Sub New()
        If (gProvider Is Nothing) Then
            gProvider = New clsOPCProvider
            gClientCount = 0
        End If
        ' Every instance is counted, including the one that created the provider;
        ' ReleaseConnection takes the count back on Dispose.
        gConnCount = gConnCount + 1
    End Sub

    Public ReadOnly Property Provider() As clsOPCProvider
        Get
            Return gProvider
        End Get
    End Property

    Public ReadOnly Property ConnCount() As Integer
        Get
            Return gClientCount + 1
        End Get
    End Property

    Public Function GetProviderItemCount() As Integer
        If (Not gProvider Is Nothing) Then
            Return gProvider.ItemCount()
        End If
        Return 0
    End Function

    Public Function GetProviderItemNames() As String
        Dim lCount As Integer
        Dim lStr As String
        lStr = ""
        If (Not gProvider Is Nothing) Then
            lCount = gProvider.ItemCount
            For i = 0 To lCount - 1
                ' GetItems(i) calls GetItems, which copies the whole item array, and then indexes
                ' the copy. Each entry ends with "|", so two items give "A|B|" and no items give
                ' an empty string.
                lStr = lStr & gProvider.GetItems(i).Name & "|"
            Next
        End If
        Return lStr
    End Function

    Public Function GetProviderItemValues() As String
        Dim lCount As Integer
        Dim lStr As String
        lStr = ""
        If (Not gProvider Is Nothing) Then
            lCount = gProvider.ItemCount
            For i = 0 To lCount - 1
                lStr = lStr & CStr(gProvider.GetItems(i).Val) & "|"
            Next
        End If
        Return lStr
    End Function

    Public Function GetProviderItemAccess() As String
        Dim lCount As Integer
        Dim lStr As String
        lStr = ""
        If (Not gProvider Is Nothing) Then
            lCount = gProvider.ItemCount
            For i = 0 To lCount - 1

                lStr = lStr & gProvider.GetItems(i).Access & "|"
            Next
        End If
        Return lStr
    End Function


    Public Function GetProviderItemQuality() As String
        Dim lCount As Integer
        Dim lStr As String
        lStr = ""
        If (Not gProvider Is Nothing) Then
            lCount = gProvider.ItemCount

            For i = 0 To lCount - 1

                lStr = lStr & gProvider.GetItems(i).Quality & "|"
            Next
        End If
        Return lStr
    End Function

    Public Sub SetProviderItemValue(ByVal Item As Integer, ByVal Value As Object)
        If (Not gProvider Is Nothing) Then
            ' Out-of-range indexes are ignored, and the item itself also drops the value unless
            ' its access allows writing.
            If (Item >= 0 AndAlso Item < gProvider.ItemCount) Then
                gProvider.GetItems(Item).SetPt = Value
            End If
        End If
    End Sub

    Public Sub ShutdownProvider()
        If (Not gProvider Is Nothing) Then
            ' Dropping the reference lets the next new connection build a fresh, empty provider.
            gProvider = Nothing
            gConnCount = 0
        End If
    End Sub

    Public Sub RegsiterClient()
        gClientCount = gClientCount + 1
    End Sub

    Public Sub UnRegisterClient()
        ' The count never goes below zero, so extra unregister calls do nothing.
        If (gClientCount > 0) Then
            gClientCount = gClientCount - 1
        End If
    End Sub

    Private disposedValue As Boolean = False        ' To detect redundant calls

    Private Sub ReleaseConnection()
        If gConnCount > 0 Then
            gConnCount = gConnCount - 1
        End If
    End Sub

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The flag stops a second Dispose call from taking the connection count down again.
        If Not Me.disposedValue Then
            ReleaseConnection()
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' No finalizer needs to run once the count has been released.
        GC.SuppressFinalize(Me)
    End Sub

End Class
