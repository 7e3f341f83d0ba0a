''' <summary>
''' Process-wide state shared by every connection: the provider and two counters.
''' </summary>
Module modStatic

    Public gProvider As clsOPCProvider = Nothing
    Public gConnCount As Integer = 0
    Public gClientCount As Integer = 0

End Module
