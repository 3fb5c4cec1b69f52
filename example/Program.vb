' Does the host's part for the module with the stand-ins from stubs/: the engine starts the
' module, opens one contact of the default Contacts folder, clicks the module's Hide and Show
' buttons and closes the contact. Arguments are Name=Value pairs: a ContactItem property sets
' that field of the contact, any other name is saved as the module's setting first.
Imports Microsoft.Office.Interop.Outlook
Imports ElnetoInterfaceEngine
Imports ElnetoShared

Module Program

    Private ReadOnly m_fields As String() = {"BusinessFaxNumber", "HomeFaxNumber", "OtherFaxNumber", _
        "Email2DisplayName", "Email2Address", "Email3DisplayName", "Email3Address", "GovernmentIDNumber"}

    Sub Main(ByVal args As String())
        Dim engine As New CEngine
        Dim contact As New ContactItem With {.Parent = _
            engine.olApp.GetNamespace("MAPI").GetDefaultFolder(OlDefaultFolders.olFolderContacts)}
        For Each arg As String In args
            Dim pair As String() = arg.Split(New Char() {"="c}, 2)
            If GetType(ContactItem).GetProperty(pair(0)) IsNot Nothing Then
                CallByName(contact, pair(0), CallType.Let, pair(1))
            Else
                SaveSetting(YSUtil_GetAppTitle(), "HideFaxNumber", pair(0), pair(1))
            End If
        Next

        Dim hfn As IModuleAPI = engine.Start("CHideFaxNumber_NET.CHideFaxNumber")
        Console.WriteLine(hfn.FriendlyName & ": Key " & hfn.Key & ", Version " & hfn.Version & ", User """ & hfn.User & """")
        hfn.YSExplorerOpen(New Explorer)
        Console.WriteLine("SendMessage: " & hfn.YSSendMessage("hello"))

        Dim inspector As Inspector = engine.OpenItem(contact)
        Print("Opened", contact)
        Click(engine, "Hide email addresses and fax numbers", inspector)
        Print("Hide", contact)
        Click(engine, "Show email addresses and fax numbers", inspector)
        Print("Show", contact)
        engine.CloseInspector(inspector)
        Print("Closed", contact)
        hfn.YSShutdown()
    End Sub

    Private Sub Click(ByVal engine As CEngine, ByVal tooltip As String, ByVal inspector As Inspector)
        Dim button As Windows.Forms.Button = engine.YSFindButtonInspector(tooltip, inspector)
        If button IsNot Nothing Then button.PerformClick()
    End Sub

    Private Sub Print(ByVal stepName As String, ByVal contact As ContactItem)
        Console.WriteLine(stepName & ", saved " & contact.SaveCount & " times:")
        For Each field As String In m_fields
            Console.WriteLine("  " & field & " = " & CallByName(contact, field, CallType.Get))
        Next
    End Sub

End Module
