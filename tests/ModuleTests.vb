Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.Office.Interop.Outlook
Imports ElnetoInterfaceEngine
Imports HideFaxNumber
Imports Xunit

''' <summary>
''' The module's jobs, started and driven through IModuleAPI by the stand-in engine, as the
''' example joins them.
''' </summary>
Public Class ModuleTests
    Inherits TestBase

    Private Const ShowTooltip As String = "Show email addresses and fax numbers"
    Private Const HideTooltip As String = "Hide email addresses and fax numbers"
    ''' <summary>
    ''' VB runs the TestBase constructor before these initializers, so each test's module starts
    ''' against a freshly cleared settings section; they run in declaration order, so m_engine
    ''' exists when the next two use it.
    ''' </summary>
    Private ReadOnly m_engine As New CEngine
    Private ReadOnly m_contacts As MAPIFolder = _
        m_engine.olApp.GetNamespace("MAPI").GetDefaultFolder(OlDefaultFolders.olFolderContacts)
    Private ReadOnly m_hfn As IModuleAPI = m_engine.Start("CHideFaxNumber_NET.CHideFaxNumber")

    Private Sub Click(ByVal tooltip As String, ByVal inspector As Inspector)
        ' A missing button makes CType give Nothing and PerformClick throw, which fails the test
        ' there.
        CType(m_engine.YSFindButtonInspector(tooltip, inspector), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub Identity()
        Assert.Equal("19", m_hfn.Key)
        Assert.Equal("HideFaxNumber", m_hfn.RegistryName)
        Assert.Equal("Hide Fax Numbers", m_hfn.FriendlyName)
        ' User is read from the UserName setting on each call, empty while that is unset.
        Assert.Equal("", m_hfn.User)
        Store("UserName", "Ann")
        Assert.Equal("Ann", m_hfn.User)
        Assert.Equal(GetType(CHideFaxNumber).Assembly.GetName().Version.ToString(), m_hfn.Version)
    End Sub

    <Fact>
    Public Sub StartupKeepsTheFirstEngineAndWritesTheAddInIdEachTime()
        Assert.Equal("19", Setting("AddInId"))
        ' Startup with a second engine writes AddInId again, yet the button is still found on the
        ' first engine, so the module keeps adding buttons through the engine it started with.
        Store("AddInId", "")
        m_hfn.YSStartup(New CEngine)
        Assert.Equal("19", Setting("AddInId"))
        Assert.NotNull(m_engine.YSFindButtonInspector(HideTooltip, m_engine.OpenItem(New ContactItem)))
    End Sub

    <Fact>
    Public Sub ExplorerOpenWritesOnlyTheMissingDefaults()
        Store("EnableAutoHide", "1")
        m_hfn.YSExplorerOpen(New Explorer)
        Assert.Equal("Fax:", Setting("FaxNumberPrefix"))
        Assert.Equal("1", Setting("EnableAutoHide"))
        ' Both folder lists, the Folder one that the engine reads for item events and the manual
        ' one, default to the Contacts folder under index 1.
        For Each prefix As String In {"Folder", "manualFolder"}
            Assert.Equal("1", Setting(prefix & "Count"))
            Assert.Equal(m_contacts.Name, Setting(prefix & "Name1"))
            Assert.Equal(m_contacts.EntryID, Setting(prefix & "EntryId1"))
            Assert.Equal(m_contacts.StoreID, Setting(prefix & "StoreId1"))
        Next
    End Sub

    <Fact>
    Public Sub ExplorerOpenRebuildsAFolderListThatNoStoreHolds()
        ' The entry id "gone" with no store id matches no folder, so the list is rebuilt to
        ' Contacts, one box reports it and auto-hide is switched off.
        Store("FolderCount", "1")
        Store("FolderEntryId1", "gone")
        Store("EnableAutoHide", "1")
        Assert.Equal({"Hide Fax Numbers Folders Reset"}, BoxesShownBy(Sub() m_hfn.YSExplorerOpen(New Explorer)))
        Assert.Equal("1", Setting("FolderCount"))
        Assert.Equal(m_contacts.EntryID, Setting("FolderEntryId1"))
        Assert.Equal("0", Setting("EnableAutoHide"))
    End Sub

    <Fact>
    Public Sub InspectorOpenAddsButtonsToContactsAndDisablesThemElsewhere()
        Dim inspector As Inspector = m_engine.OpenItem(New ContactItem)
        Dim show As Button = m_engine.YSFindButtonInspector(ShowTooltip, inspector)
        Dim hide As Button = m_engine.YSFindButtonInspector(HideTooltip, inspector)
        Assert.Equal("Show Email/Fax Numbers", show.Text)
        Assert.Equal("Hide Email/Fax Numbers", hide.Text)
        ' Reopening the same inspector on an item that is not a contact disables the buttons
        ' already added to it.
        inspector.CurrentItem = New Object
        m_hfn.YSInspectorOpen(inspector)
        Assert.False(show.Enabled)
        Assert.False(hide.Enabled)
        Store("InspectorButtonWanted", "0")
        Assert.Null(m_engine.YSFindButtonInspector(ShowTooltip, m_engine.OpenItem(New ContactItem)))
    End Sub

    <Fact>
    Public Sub ButtonsHideAndShowTheActiveContactByTheMethodSetting()
        ' This contact has no Parent, so the engine raises no item events for it and only the
        ' clicks change it, by the default Prefix method with this label.
        Store("FaxNumberPrefix", "F:")
        Dim contact As New ContactItem With {.BusinessFaxNumber = "555"}
        Dim inspector As Inspector = m_engine.OpenItem(contact)
        Click(HideTooltip, inspector)
        Assert.Equal("F:555", contact.BusinessFaxNumber)
        Click(ShowTooltip, inspector)
        Assert.Equal("555", contact.BusinessFaxNumber)
        Store("Method", "Hidden")
        BoxesShownBy(Sub() Click(HideTooltip, inspector))
        Assert.Equal("", contact.BusinessFaxNumber)
        Assert.Equal("<SSBusinessFaxNumber>555</SSBusinessFaxNumber>", contact.GovernmentIDNumber)
    End Sub

    <Fact>
    Public Sub AWatchedContactIsHiddenAndSavedOnceAutoHideIsOn()
        ' Opening the explorer writes the default folder list, so a contact whose Parent is that
        ' folder gets the engine's item events.
        m_hfn.YSExplorerOpen(New Explorer)
        Dim contact As New ContactItem With {.Parent = m_contacts, .BusinessFaxNumber = "555"}
        Dim inspector As Inspector = m_engine.OpenItem(contact)
        Assert.Equal("555", contact.BusinessFaxNumber)
        ' Auto-hide is read when the event arrives, so switching it on after the open makes the
        ' close label and save the contact; the next open finds it labelled and saves nothing.
        Store("EnableAutoHide", "1")
        m_engine.CloseInspector(inspector)
        Assert.Equal("Fax:555", contact.BusinessFaxNumber)
        Assert.Equal(1, contact.SaveCount)
        m_engine.OpenItem(contact)
        Assert.Equal(1, contact.SaveCount)
    End Sub

    <Fact>
    Public Sub AutoHideSkipsAnEmptyLabelAndReportsABadSwitch()
        m_hfn.YSExplorerOpen(New Explorer)
        Dim contact As New ContactItem With {.Parent = m_contacts, .BusinessFaxNumber = "555"}
        Store("EnableAutoHide", "1")
        ' An empty label leaves the contact unchanged, and a switch value that is not a number
        ' ends in a box titled after ProcessItem.
        Store("FaxNumberPrefix", "")
        m_engine.OpenItem(contact)
        Assert.Equal("555", contact.BusinessFaxNumber)
        Store("EnableAutoHide", "on")
        Assert.Equal({"HideFaxNumber.ProcessItem"}, BoxesShownBy(Sub() m_engine.OpenItem(contact)))
    End Sub

    <Fact>
    Public Sub ClosingAContactHidesItOnlyWithTheHiddenMethod()
        Store("EnableAutoHide", "1")
        Store("FaxNumberPrefix", "Fax:")
        ' Without a Parent only the inspector close reaches the module; it leaves the contact
        ' alone under Prefix and hides and saves it once under Hidden.
        Dim contact As New ContactItem With {.BusinessFaxNumber = "555"}
        m_engine.CloseInspector(m_engine.OpenItem(contact))
        Assert.Equal("555", contact.BusinessFaxNumber)
        Store("Method", "Hidden")
        BoxesShownBy(Sub() m_engine.CloseInspector(m_engine.OpenItem(contact)))
        Assert.Equal("", contact.BusinessFaxNumber)
        Assert.Equal(1, contact.SaveCount)
    End Sub

    <Fact>
    Public Sub SendMessageAnswersNoError()
        Assert.Equal("noerror", m_hfn.YSSendMessage("anything"))
    End Sub

    <Fact>
    Public Sub ShutdownLogsAndReleasesTheEngine()
        ' Once shut down, the module's next call throws NullReferenceException.
        m_hfn.YSShutdown()
        Assert.Contains("Shutdown: HideFaxNumber is stopping", File.ReadAllText(LogFile))
        Assert.Throws(Of NullReferenceException)(Sub() m_hfn.YSExplorerOpen(New Explorer))
    End Sub

End Class
