' Acts as a plug-in module for an Outlook host engine that hides or shows fax numbers and email
' addresses on contact items, with all options kept in the registry section "HideFaxNumber" under
' the application title. The engine must call YSStartup first to hand over the engine object,
' which every later member uses. YSExplorerOpen subscribes to item-editor open and close events
' and seeds default settings. Those events, and inspector closes when Method is "Hidden", reach
' ProcessItem, which hides numbers on contacts only while EnableAutoHide is on. Inspector buttons
' let the user show or hide them by hand.
Option Explicit On

Imports System.Windows.Forms
Imports Microsoft.Office.Interop
Imports ElnetoInterfaceEngine.EventSelectors
Imports System.Runtime.InteropServices
Imports ElnetoInterfaceEngine
Imports HideFaxNumber.HideFaxNumberShared
Imports HideFaxNumber.HideFaxNumberShared.HFN
Imports ElnetoShared
Imports ElnetoShared.CYSUtil

''' <summary>
''' Registers the class under this COM ProgID so the host can create it by name.
''' </summary>
<ProgId("CHideFaxNumber_NET.CHideFaxNumber")> _
Public Class CHideFaxNumber
    Implements IModuleAPI

    ''' <summary>
    ''' Returned as text by Key and written to the registry value AddInId at startup.
    ''' </summary>
    Private Const m_addInId As Integer = 19
    ' So when saved to registry we will treat it as a string.

    Private m_engine As IEngineAPI
    
    ''' <summary>
    ''' Passed to YSAddButtonInspector when the buttons are made and compared against in
    ''' YSButtonAction to tell which button was clicked.
    ''' </summary>
    Private Const m_inspectorShowButtonId As Integer = 1
    Private Const m_inspectorHideButtonId As Integer = 2
    ''' <summary>
    ''' Used both to label the buttons and, in YSInspectorOpen, to look them up again with
    ''' YSFindButtonInspector, so editing one text changes both.
    ''' </summary>
    Private Const m_inspectorShowTooltip As String = "Show email addresses and fax numbers"
    Private Const m_inspectorHideTooltip As String = "Hide email addresses and fax numbers"


    ''' <summary>
    ''' Drops the reference to the host engine.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        m_engine = Nothing
    End Sub

    Private Sub m_contact_Close(ByRef Cancel As Boolean)
    End Sub

    Private Sub m_contact_Write(ByRef Cancel As Boolean)
    End Sub


    ''' <summary>
    ''' Gives the engine the module's identity as the numeric id in string form, "19".
    ''' </summary>
    Private ReadOnly Property Key() As String Implements IModuleAPI.Key
        Get
            Return CStr(m_addInId)
        End Get
    End Property

    Private ReadOnly Property RegistryName() As String Implements IModuleAPI.RegistryName
        Get
            Return "HideFaxNumber"
        End Get
    End Property

    Private ReadOnly Property FriendlyName() As String Implements IModuleAPI.FriendlyName
        Get
            Return "Hide Fax Numbers"
        End Get
    End Property

    ''' <summary>
    ''' Reads UserName from the module's registry section and yields an empty string when it is
    ''' absent.
    ''' </summary>
    Private ReadOnly Property User() As String Implements IModuleAPI.User
        Get
            User = GetSetting(YSUtil_GetAppTitle, "HideFaxNumber", "UserName", "")
        End Get
    End Property

    ''' <summary>
    ''' Reports the running assembly's version.
    ''' </summary>
    Private ReadOnly Property Version() As String Implements IModuleAPI.Version
        Get
            Return My.Application.Info.Version.ToString
        End Get
    End Property


    'the following subs must be identical amongst all Modules

    Private Function YSStartup(ByRef Engine As Object) As Integer Implements IModuleAPI.YSStartup
        ' Any error jumps to L0, is shown to the user and cleared; the function returns 0 on every
        ' path.
        On Error GoTo L0

        ' Keeps the first engine given; a later startup call with another engine does not replace
        ' it.
        If m_engine Is Nothing Then
            m_engine = CType(Engine, IEngineAPI)
        End If

        SaveSetting(YSUtil_GetAppTitle, "HideFaxNumber", "AddInId", CStr(m_addInId))

        Exit Function
L0:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "HideFaxNumber.Startup")
        Err.Clear()
    End Function

    Private Function YSShutdown() As Integer Implements IModuleAPI.YSShutdown
        ' Frees Redemption's MAPI resources through its COM ProgID, logs the stop, then releases
        ' the engine.
        On Error GoTo L0
        Dim mapiUtils As Redemption.MAPIUtils
        mapiUtils = CType(CreateObject("SSOutlook.SSMAPIUtils"), Redemption.MAPIUtils)
        mapiUtils.Cleanup()
        mapiUtils = Nothing

        Dim loggingObj As New CLog
        loggingObj.SaveMessage("HideFaxNumber", "Shutdown", "HideFaxNumber is stopping", False)
        loggingObj = Nothing
        m_engine = Nothing
        Exit Function
L0:

        YSUtil_MsgBox("Error ocurred during shutdown.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "HideFaxNumber.YSShutdown")
    End Function

    ''' <summary>
    ''' Writes each default only when its value is missing, so repeated calls change nothing unless
    ''' a folder count was set back to "0". Absence is detected by reading with the sentinel default
    ''' "Not Found".
    ''' </summary>
    Private Sub EnsureDefaultSettings()
        On Error GoTo L0

        ' set up the default settings (on the first time run of this addin)
        'if on first time run, set the setting
        Dim settingCheck As String
        settingCheck = GetSetting(YSUtil_GetAppTitle, "HideFaxNumber", "FaxNumberPrefix", "Not Found")
        If settingCheck = "Not Found" Then
            ' First run gets the prefix "Fax:", which ProcessItem and the buttons pass on when
            ' hiding.
            SaveSetting(YSUtil_GetAppTitle, "HideFaxNumber", "FaxNumberPrefix", "Fax:")
        End If

        ' do we need to set up the default folder?
        ' we need to do this ONLY if there is no setting there OR the setting reports 0
        ' (we'd be starting over for some odd reason)

        settingCheck = GetSetting(YSUtil_GetAppTitle, "HideFaxNumber", "FolderCount", "Not Found")
        ' Example: when YSExplorerOpen gets -2 it stores FolderCount "0" and then calls this
        ' method, which turns off auto-hide, sets FolderCount to "1" and stores the default
        ' Contacts folder as entry 1.
        If settingCheck = "Not Found" Or settingCheck = "0" Then
            ' Auto-hide is forced off only on such a reset; on a first run it is set by the later
            ' check.
            If settingCheck = "0" Then
                'need to default to FALSE
                SaveSetting(YSUtil_GetAppTitle, "HideFaxNumber", "EnableAutoHide", "0")
            End If
            SaveSetting(YSUtil_GetAppTitle, "HideFaxNumber", "FolderCount", "1")
            ' so now we set the default folder as the default Contacts folder

            Dim olNameSpace As Outlook.NameSpace
            Dim olFolder As Outlook.MAPIFolder

            ' Needs m_engine from YSStartup; without it the call fails and control goes to L0.
            olNameSpace = m_engine.olApp.GetNamespace("MAPI")
            olFolder = olNameSpace.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderContacts)

            ' Entries are numbered from 1 to match the count of "1"; if no Contacts folder is
            ' found the count still reads 1 with no entry.
            If Not olFolder Is Nothing Then
                SaveSetting(YSUtil_GetAppTitle, "HideFaxNumber", "FolderName1", olFolder.Name)
                SaveSetting(YSUtil_GetAppTitle, "HideFaxNumber", "FolderEntryId1", olFolder.EntryID)
                SaveSetting(YSUtil_GetAppTitle, "HideFaxNumber", "FolderStoreId1", olFolder.StoreID)
            End If
            olFolder = Nothing
            olNameSpace = Nothing
        End If

        ' A second folder list, with keys prefixed "manual", is seeded the same way and
        ' independently of the first.
        settingCheck = GetSetting(YSUtil_GetAppTitle, "HideFaxNumber", "manualFolderCount", "Not Found")
        If settingCheck = "Not Found" Or settingCheck = "0" Then
            SaveSetting(YSUtil_GetAppTitle, "HideFaxNumber", "manualFolderCount", "1")
            ' so now we set the default folder as the default Contacts folder

            Dim olNameSpace As Outlook.NameSpace
            Dim olFolder As Outlook.MAPIFolder

            olNameSpace = m_engine.olApp.GetNamespace("MAPI")
            olFolder = olNameSpace.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderContacts)

            If Not olFolder Is Nothing Then
                SaveSetting(YSUtil_GetAppTitle, "HideFaxNumber", "manualFolderName1", olFolder.Name)
                SaveSetting(YSUtil_GetAppTitle, "HideFaxNumber", "manualFolderEntryId1", olFolder.EntryID)
                SaveSetting(YSUtil_GetAppTitle, "HideFaxNumber", "manualFolderStoreId1", olFolder.StoreID)
            End If
            olFolder = Nothing
            olNameSpace = Nothing
        End If

        ' On first run auto-hide starts off, so ProcessItem does nothing until the user enables
        ' it.
        settingCheck = GetSetting(YSUtil_GetAppTitle, "HideFaxNumber", "EnableAutoHide", "Not Found")
        If settingCheck = "Not Found" Then
            SaveSetting(YSUtil_GetAppTitle, "HideFaxNumber", "EnableAutoHide", "0")
        End If

        Exit Sub

L0:
        YSUtil_MsgBox("Error occurred.  Reason:" & Err.Description, MsgBoxStyle.OkOnly, "HideFaxNumber.EnsureDefaultSettings")
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Ignores the message text and always answers "noerror".
    ''' </summary>
    Private Function YSSendMessage(ByRef theMessage As String) As String Implements IModuleAPI.YSSendMessage
        On Error GoTo L0
        Return "noerror"
L0:

        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "HideFaxNumber.SendMessage")
    End Function

    Private Function YSExplorerOpen(ByVal explorer As Outlook.Explorer) As Integer Implements IModuleAPI.YSExplorerOpen
        Dim theReturnCode As Integer
        ' Asks the engine to watch editor-open events in the folders listed under this module's
        ' registry settings.
        theReturnCode = m_engine.YSSubscribeToMultipleItemEvents(Me, EventSelectorType.ITEM_EDITOR_OPEN, YSUtil_GetAppTitle, "HideFaxNumber")

        ' -2 means the stored folders were not found in any store, so the list is cleared and the
        ' user is asked to pick folders again.
        If theReturnCode = -2 Then
            ' means that the folder was not found in any Outlook stores
            '  reset folder list and tell user to do this again

            SaveSetting(YSUtil_GetAppTitle, "HideFaxNumber", "FolderCount", "0")

            MsgBox("Please be sure to select the folders to watch again in the Elneto Software configuration window.", _
              , "Hide Fax Numbers Folders Reset")
        End If

        ' do we need to do default folders Setup?
        'this was originally done at first load but was causing an unchecked.exception error, whose reason was
        'not known.  Actually we find subsequent to 'loading' we can set defaults, so now doing it here everytime.
        m_engine.YSSubscribeToMultipleItemEvents(Me, EventSelectorType.ITEM_EDITOR_CLOSE, YSUtil_GetAppTitle, "HideFaxNumber")

        ' Runs after both subscriptions, so defaults written here, including a reset folder list,
        ' only affect later subscription calls.
        EnsureDefaultSettings()

    End Function

    Private Function YSExplorerClose(ByVal explorer As Outlook.Explorer) As Integer Implements IModuleAPI.YSExplorerClose
    End Function

    Private Function YSExplorerActivate(ByVal explorer As Outlook.Explorer) As Integer Implements IModuleAPI.YSExplorerActivate
    End Function

    Private Function YSExplorerDeactivate(ByVal explorer As Outlook.Explorer) As Integer Implements IModuleAPI.YSExplorerDeactivate
    End Function

    ''' <summary>
    ''' Not bound to the interface; the engine's inspector-deactivate call reaches
    ''' YSInspectorDeactivate1 instead.
    ''' </summary>
    Private Function YSInspectorDeactivate(ByVal inspector As Outlook.Inspector) As Integer
    End Function

    Private Function YSInspectorOpen(ByVal inspector As Outlook.Inspector) As Integer Implements IModuleAPI.YSInspectorOpen
        Dim buttonWanted As Integer
        ' InspectorButtonWanted defaults to "1"; only "0" turns the buttons off.
        buttonWanted = CInt(GetSetting(YSUtil_GetAppTitle, "HideFaxNumber", "InspectorButtonWanted", "1"))
        If buttonWanted = 0 Then
            Exit Function
        End If

        ' Contacts get both the Show and the Hide button.
        If OutlookTypeName(inspector.CurrentItem) = "ContactItem" Then

            m_engine.YSAddButtonInspector(Me, m_inspectorShowButtonId, 258, _
            m_inspectorShowTooltip, False, inspector, "ShowFaxNumber", "Show Email/Fax Numbers")
            m_engine.YSAddButtonInspector(Me, m_inspectorHideButtonId, 258, m_inspectorHideTooltip, False, inspector, _
            "HideFaxNumberHide", "Hide Email/Fax Numbers")
        Else
            ' Other item types get any Show or Hide button already present disabled rather than
            ' removed.
            Dim button As Windows.Forms.Button

            button = CType(m_engine.YSFindButtonInspector(m_inspectorShowTooltip, inspector), Windows.Forms.Button)
            If Not button Is Nothing Then
                button.Enabled = False
            End If
            button = Nothing

            button = CType(m_engine.YSFindButtonInspector(m_inspectorHideTooltip, inspector), Windows.Forms.Button)
            If Not button Is Nothing Then
                button.Enabled = False
            End If
            button = Nothing
        End If
    End Function

    ''' <summary>
    ''' Closing a contact's window runs ProcessItem only when Method is "Hidden" (default "Prefix");
    ''' ProcessItem still requires EnableAutoHide.
    ''' </summary>
    Private Function YSInspectorClose(ByVal inspector As Outlook.Inspector) As Integer Implements IModuleAPI.YSInspectorClose
        On Error GoTo L0
        Dim wMethod As String
        Dim item As Object
        wMethod = GetSetting(YSUtil_GetAppTitle, "HideFaxNumber", "Method", "Prefix")
        If wMethod = "Hidden" Then
            If Not inspector Is Nothing Then
                item = inspector.CurrentItem
                If OutlookTypeName(item) = "ContactItem" Then
                    ProcessItem(item)
                End If
                item = Nothing
            End If
        End If

        Exit Function
L0:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "HideFaxNumber.YSInspectorClose")
        item = Nothing
        Err.Clear()
    End Function

    Private Function YSInspectorActivate(ByVal inspector As Outlook.Inspector) As Integer Implements IModuleAPI.YSInspectorActivate
    End Function

    Private Function YSInspectorDeactivate1(ByVal inspector As Outlook.Inspector) As Integer Implements IModuleAPI.YSInspectorDeactivate
    End Function

    ''' <summary>
    ''' Acts on the item in the currently active inspector. Show passes True and Hide passes False
    ''' to ShowHideFaxOneContact; here the result is ignored and the item is not saved, unlike
    ''' ProcessItem.
    ''' </summary>
    Private Function YSButtonAction(ByRef buttonId As Integer, ByRef CancelDefault As Boolean) As Integer Implements IModuleAPI.YSButtonAction
        Dim prefix As String
        If buttonId = m_inspectorShowButtonId Then

            Dim c As Object
            c = m_engine.olApp.ActiveInspector.CurrentItem
            If c.Class = Outlook.OlObjectClass.olContact Then
                ' The prefix defaults to an empty string here, while ProcessItem skips an empty
                ' prefix.
                prefix = GetSetting(YSUtil_GetAppTitle, "HideFaxNumber", "FaxNumberPrefix", "")
                ShowHideFaxOneContact(c, True, prefix, "")
            End If
            c = Nothing
        ElseIf buttonId = m_inspectorHideButtonId Then
            Dim c As Object
            c = m_engine.olApp.ActiveInspector.CurrentItem
            If c.Class = Outlook.OlObjectClass.olContact Then
                prefix = GetSetting(YSUtil_GetAppTitle, "HideFaxNumber", "FaxNumberPrefix", "")
                ShowHideFaxOneContact(c, False, prefix, "")
            End If
            c = Nothing

        End If


    End Function

    Private Function YSMenuAction(ByRef menuId As Integer, ByRef CancelDefault As Boolean) As Integer Implements IModuleAPI.YSMenuAction
    End Function

    Private Function YSHotkeyAction(ByRef theHotkey As HookLibrary.KeyStroke) As Integer Implements IModuleAPI.YSHotkeyAction
    End Function

    ''' <summary>
    ''' Both editor-open and editor-close events go to ProcessItem; every other event is ignored and
    ''' Cancel is left as it is.
    ''' </summary>
    Private Function YSItemEvent(ByRef EventSelector As EventSelectorType, ByRef item As Object, ByRef Cancel As Boolean, ByRef folderEntryId As String, ByRef folderStoreId As String) As Integer Implements IModuleAPI.YSItemEvent
        If EventSelector = EventSelectorType.ITEM_EDITOR_CLOSE Or _
            EventSelector = EventSelectorType.ITEM_EDITOR_OPEN Then
            ProcessItem(item)
        End If

    End Function

    ''' <summary>
    ''' Hands the message to the engine's log, tagged with this module.
    ''' </summary>
    Private Sub WriteToLog(ByRef functionName As String, ByRef msg As String)
        m_engine.WriteToLog(Me, functionName, msg)
    End Sub

    ''' <summary>
    ''' LastLineNumber is set to 2, 4 and 6 as steps pass and is shown in the error message to tell
    ''' how far processing got.
    ''' </summary>
    Private Sub ProcessItem(ByRef item As Object)
        Dim ret As Integer
        Dim hideFaxNumberPrefix As String
        Dim LastLineNumber As Integer = 2
        On Error GoTo L0
        'in here, test the ini options and choose what we will do
        'quickest way is to test the option and then delete from hide once Edit_Open

        'don't do this addin automatically?
        ' if so, get out quick
        ret = CInt(GetSetting(YSUtil_GetAppTitle, "HideFaxNumber", "EnableAutoHide", "0"))
        ' EnableAutoHide of "0", or missing, stops all automatic hiding.
        If ret = 0 Then
            Exit Sub
        End If


        LastLineNumber = 4
        If OutlookTypeName(item) = "ContactItem" Then

            'get_setting is we expect the string always
            hideFaxNumberPrefix = GetSetting(YSUtil_GetAppTitle, "HideFaxNumber", "FaxNumberPrefix", "Not Found")
            ' Skips the contact when the prefix setting is missing or empty.
            If Not hideFaxNumberPrefix = "Not Found" And Not hideFaxNumberPrefix = "" Then
                LastLineNumber = 6
                ' False asks for hiding, as with the Hide button.
                ret = ShowHideFaxOneContact(item, False, hideFaxNumberPrefix, "")
                ' Only a result of 1 saves the contact; any other result leaves it unsaved.
                If ret = 1 Then
                    item.Save()
                End If
            End If

        End If

        Exit Sub
L0:
        YSUtil_MsgBox("Error occurred processing an item for hide fax number.  LastLineNumber: " & CStr(LastLineNumber) & "; Reason: " & Err.Description, MsgBoxStyle.OkOnly, "HideFaxNumber.ProcessItem")

    End Sub
End Class
