' Stand-in for the suite's engine (ElnetoInterfaceEngine), which in use loads the modules into
' Outlook: the interfaces between engine and module, and CEngine, a plain engine that starts one
' module, keeps its item event subscriptions and inspector buttons, and opens and closes items
' for it in the Outlook stand-in.
Imports Microsoft.Office.Interop.Outlook
Imports ElnetoInterfaceEngine.EventSelectors

Namespace ElnetoInterfaceEngine

    Public Class EventSelectors
        Public Enum EventSelectorType
            ITEM_EDITOR_OPEN
            ITEM_EDITOR_CLOSE
        End Enum
    End Class

    Public Interface IModuleAPI
        ReadOnly Property Key() As String
        ReadOnly Property RegistryName() As String
        ReadOnly Property FriendlyName() As String
        ReadOnly Property User() As String
        ReadOnly Property Version() As String
        Function YSStartup(ByRef Engine As Object) As Integer
        Function YSShutdown() As Integer
        Function YSSendMessage(ByRef theMessage As String) As String
        Function YSExplorerOpen(ByVal explorer As Explorer) As Integer
        Function YSExplorerClose(ByVal explorer As Explorer) As Integer
        Function YSExplorerActivate(ByVal explorer As Explorer) As Integer
        Function YSExplorerDeactivate(ByVal explorer As Explorer) As Integer
        Function YSInspectorOpen(ByVal inspector As Inspector) As Integer
        Function YSInspectorClose(ByVal inspector As Inspector) As Integer
        Function YSInspectorActivate(ByVal inspector As Inspector) As Integer
        Function YSInspectorDeactivate(ByVal inspector As Inspector) As Integer
        Function YSButtonAction(ByRef buttonId As Integer, ByRef CancelDefault As Boolean) As Integer
        Function YSMenuAction(ByRef menuId As Integer, ByRef CancelDefault As Boolean) As Integer
        Function YSHotkeyAction(ByRef theHotkey As HookLibrary.KeyStroke) As Integer
        Function YSItemEvent(ByRef EventSelector As EventSelectorType, ByRef item As Object, ByRef Cancel As Boolean, _
                             ByRef folderEntryId As String, ByRef folderStoreId As String) As Integer
    End Interface

    Public Interface IEngineAPI
        ReadOnly Property olApp() As Application
        Function YSSubscribeToMultipleItemEvents(ByVal theModule As Object, ByVal selector As EventSelectorType, _
                                                 ByVal appTitle As String, ByVal section As String) As Integer
        Function YSAddButtonInspector(ByVal theModule As Object, ByVal buttonId As Integer, ByVal faceId As Integer, _
                                      ByVal tooltip As String, ByVal beginGroup As Boolean, ByVal inspector As Inspector, _
                                      ByVal tag As String, ByVal caption As String) As Object
        Function YSFindButtonInspector(ByVal tooltip As String, ByVal inspector As Inspector) As Object
        Sub WriteToLog(ByVal theModule As Object, ByVal functionName As String, ByVal msg As String)
    End Interface

    Public Class CEngine
        Implements IEngineAPI

        Private ReadOnly m_olApp As New Application
        Private m_module As IModuleAPI
        Private ReadOnly m_subscriptions As New List(Of Subscription)
        Private ReadOnly m_buttons As New Dictionary(Of Inspector, Dictionary(Of String, Windows.Forms.Button))

        Public ReadOnly Property olApp() As Application Implements IEngineAPI.olApp
            Get
                Return m_olApp
            End Get
        End Property

        ''' <summary>Creates the module by its ProgId and starts it with this engine.</summary>
        Public Function Start(ByVal progId As String) As IModuleAPI
            m_module = CType(CreateObject(progId), IModuleAPI)
            m_module.YSStartup(Me)
            Return m_module
        End Function

        ''' <summary>
        ''' Remembers the subscription. Answers -2 when a folder that the section lists is in no
        ''' store, else 0.
        ''' </summary>
        Public Function YSSubscribeToMultipleItemEvents(ByVal theModule As Object, ByVal selector As EventSelectorType, _
                ByVal appTitle As String, ByVal section As String) As Integer Implements IEngineAPI.YSSubscribeToMultipleItemEvents
            m_subscriptions.Add(New Subscription With {.Subscriber = CType(theModule, IModuleAPI), .Selector = selector, _
                                .AppTitle = appTitle, .Section = section})
            If ListedFolders(appTitle, section).Any(Function(f) FolderOf(f) Is Nothing) Then Return -2
            Return 0
        End Function

        Public Function OpenItem(ByVal item As Object) As Inspector
            Dim inspector As New Inspector With {.CurrentItem = item}
            m_olApp.ActiveInspector = inspector
            m_module.YSInspectorOpen(inspector)
            RaiseItemEvent(EventSelectorType.ITEM_EDITOR_OPEN, item)
            Return inspector
        End Function

        Public Sub CloseInspector(ByVal inspector As Inspector)
            RaiseItemEvent(EventSelectorType.ITEM_EDITOR_CLOSE, inspector.CurrentItem)
            m_module.YSInspectorClose(inspector)
            m_buttons.Remove(inspector)
            If m_olApp.ActiveInspector Is inspector Then m_olApp.ActiveInspector = Nothing
        End Sub

        ''' <summary>Tells each subscriber whose section lists the item's folder at this moment.</summary>
        Private Sub RaiseItemEvent(ByVal selector As EventSelectorType, ByVal item As Object)
            Dim folder As MAPIFolder = TryCast(item, ContactItem)?.Parent
            If folder Is Nothing Then Return
            For Each s As Subscription In m_subscriptions.ToArray()
                If s.Selector = selector AndAlso ListedFolders(s.AppTitle, s.Section).Any(Function(f) FolderOf(f) Is folder) Then
                    s.Subscriber.YSItemEvent(selector, item, False, folder.EntryID, folder.StoreID)
                End If
            Next
        End Sub

        ''' <summary>The entry id and store id of each folder that the settings section lists.</summary>
        Private Iterator Function ListedFolders(ByVal appTitle As String, ByVal section As String) As IEnumerable(Of String())
            For i As Integer = 1 To CInt(GetSetting(appTitle, section, "FolderCount", "0"))
                Yield {GetSetting(appTitle, section, "FolderEntryId" & i), GetSetting(appTitle, section, "FolderStoreId" & i)}
            Next
        End Function

        Private Function FolderOf(ByVal ids As String()) As MAPIFolder
            Return m_olApp.GetNamespace("MAPI").GetFolderFromID(ids(0), ids(1))
        End Function

        Public Function YSAddButtonInspector(ByVal theModule As Object, ByVal buttonId As Integer, ByVal faceId As Integer, _
                ByVal tooltip As String, ByVal beginGroup As Boolean, ByVal inspector As Inspector, _
                ByVal tag As String, ByVal caption As String) As Object Implements IEngineAPI.YSAddButtonInspector
            Dim button As New Windows.Forms.Button With {.Text = caption, .Tag = tag}
            AddHandler button.Click, Sub() CType(theModule, IModuleAPI).YSButtonAction(buttonId, False)
            If Not m_buttons.ContainsKey(inspector) Then m_buttons(inspector) = New Dictionary(Of String, Windows.Forms.Button)
            m_buttons(inspector)(tooltip) = button
            Return button
        End Function

        Public Function YSFindButtonInspector(ByVal tooltip As String, ByVal inspector As Inspector) As Object Implements IEngineAPI.YSFindButtonInspector
            If m_buttons.ContainsKey(inspector) AndAlso m_buttons(inspector).ContainsKey(tooltip) Then
                Return m_buttons(inspector)(tooltip)
            End If
            Return Nothing
        End Function

        Public Sub WriteToLog(ByVal theModule As Object, ByVal functionName As String, ByVal msg As String) Implements IEngineAPI.WriteToLog
            Console.WriteLine(CType(theModule, IModuleAPI).RegistryName & "." & functionName & ": " & msg)
        End Sub

        Private Class Subscription
            Public Subscriber As IModuleAPI
            Public Selector As EventSelectorType
            Public AppTitle As String
            Public Section As String
        End Class
    End Class

End Namespace
