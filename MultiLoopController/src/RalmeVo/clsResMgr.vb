' Loads display strings from file-based resource sets for a chosen language and looks them up by
' name. Setting Language replaces the resource manager, so it must be set before Rs is called;
' until then Rs has no manager and reports an error.
Imports System.Resources

Namespace RalmeVo
    Public Class clsResMgr
        Private rm As ResourceManager
        Private meLang As Lang
        ''' <summary>
        ''' Returns the named string from the current set; any exception, including a call made
        ''' before Language is set, shows a message box and returns Nothing.
        ''' </summary>
        Public Function Rs(ByVal Name As String) As String
            Try
                Rs = rm.GetString(Name)
            Catch ex As Exception
                MsgBox("Error in Get Resource String " & ex.ToString())
            End Try
        End Function
        Public Enum Lang
            English
            German
            French
            Spanish
            Italian
        End Enum
        Public Property Language() As Lang
            Get
                Language = meLang
            End Get

            Set(ByVal Value As Lang)
                meLang = Value

                ' Released and cleared first so a failed load leaves no earlier language's strings
                ' in use, and no earlier resource file open.
                If Not rm Is Nothing Then rm.ReleaseAllResources()
                rm = Nothing
                If Value = Lang.English Then
                    rm = ResourceManager.CreateFileBasedResourceManager(AppPath & "BF310Eng", ".", Nothing)
                ElseIf Value = Lang.French Then
                    rm = ResourceManager.CreateFileBasedResourceManager(AppPath & "BF310Fre", ".", Nothing)
                ElseIf Value = Lang.German Then
                    rm = ResourceManager.CreateFileBasedResourceManager(AppPath & "BF310Ger", ".", Nothing)
                ElseIf Value = Lang.Spanish Then
                    rm = ResourceManager.CreateFileBasedResourceManager(AppPath & "BF310Spa", ".", Nothing)
                Else
                    rm = ResourceManager.CreateFileBasedResourceManager(AppPath & "BF310Eng", ".", Nothing)
                End If
            End Set

        End Property
    End Class
End Namespace
