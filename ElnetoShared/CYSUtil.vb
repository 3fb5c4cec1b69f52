Imports Microsoft.Office.Interop.Outlook

''' <summary>
''' The suite's shared helpers that every module calls.
''' </summary>
Public Module CYSUtil

    ''' <summary>
    ''' The suite's title: every module keeps its settings and its log under it.
    ''' </summary>
    Public Function YSUtil_GetAppTitle() As String
        Return "Elneto Software"
    End Function

    Public Function YSUtil_MsgBox(ByVal prompt As String, Optional ByVal buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, _
                                  Optional ByVal title As String = "") As MsgBoxResult
        Return MsgBox(prompt, buttons, title)
    End Function

    ''' <summary>
    ''' The mail client's type name of an item: "ContactItem" for a contact, else its own type name.
    ''' </summary>
    Public Function OutlookTypeName(ByVal item As Object) As String
        If TypeOf item Is ContactItem Then
            Return "ContactItem"
        End If
        Return TypeName(item)
    End Function

End Module
