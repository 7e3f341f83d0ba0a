''' <summary>
''' Lets items read, write and get the quality of device values by numeric handle.
''' </summary>
Public Interface OPCDeviceInterface
    Function ReadValue(ByVal Handle As Int64) As Object
    Function GetQuality(ByVal Handle As Int64) As Short
    Function WriteValue(ByVal Handle As Int64, ByVal Value As Object) As Boolean
End Interface
