''' <summary>
''' Holds the items in an array sized exactly to the item count, with each item found by its name.
''' </summary>
Public Class clsOPCProvider
    Inherits MarshalByRefObject

    Private mItemCount As Integer
    Private mItems() As clsOPCItem

    Public ReadOnly Property ItemCount() As Integer
        Get
            Return mItemCount
        End Get
    End Property

    Public Function GetItems() As clsOPCItem()
        Dim lItems() As clsOPCItem
        ' A nonzero count counts as True. With no items the caller gets Nothing, not an empty
        ' array, and the copy shares the same item objects.
        If mItemCount Then
            ReDim lItems(0 To mItemCount - 1)
            For i = 0 To mItemCount - 1
                lItems(i) = mItems(i)
            Next
            Return lItems
        End If
        Return Nothing
    End Function


    Public Sub AddItem(ByVal Name As String, ByVal Handle As Int64, ByVal Access As Integer, ByVal DevIF As OPCDeviceInterface)
        Dim lIndex As Integer
        Dim i As Integer
        lIndex = -1
        If (mItemCount > 0) Then
            For i = 0 To mItemCount - 1
                If (Not mItems(i) Is Nothing) Then
                    If (mItems(i).Name = Name) Then
                        lIndex = i
                        Exit For
                    End If
                End If
            Next
        End If
        ' An existing name is replaced where it stands, so its index and the count do not change.
        If (lIndex >= 0) Then
            mItems(lIndex) = Nothing
            mItems(lIndex) = New clsOPCItem(Name, Handle, Access, DevIF)
        Else
            ' The array grows by one slot per new item: with two items it becomes 0 To 2 and the
            ' new item goes in at index 2.
            ReDim Preserve mItems(0 To mItemCount)
            mItems(mItemCount) = New clsOPCItem(Name, Handle, Access, DevIF)
            mItemCount = mItemCount + 1
        End If
    End Sub

    Public Sub RemoveItem(ByVal Name As String)
        Dim lIndex As Integer
        Dim i As Integer
        lIndex = -1
        If (mItemCount > 0) Then
            For i = 0 To mItemCount - 1
                If (Not mItems(i) Is Nothing) Then
                    If (mItems(i).Name = Name) Then
                        lIndex = i
                        Exit For
                    End If
                End If
            Next
        End If
        If (lIndex >= 0) Then
            ' Later items shift left over the removed one. Removing B from A,B,C copies C into
            ' slot 1, and then the array shrinks to two slots. Removing the last item leaves a
            ' zero-length array.
            For i = lIndex To mItemCount - 2
                mItems(i) = mItems(i + 1)
            Next
            mItemCount = mItemCount - 1
            ReDim Preserve mItems(0 To mItemCount - 1)
        End If
    End Sub

    Public Sub New()
        mItemCount = 0
    End Sub

End Class
