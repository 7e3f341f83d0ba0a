''' <summary>
''' Declares frmmain, reachable only within its own assembly, with an empty body.
''' </summary>
Friend Class frmmain

End Class
