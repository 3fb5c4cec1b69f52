' Stand-in for the Outlook mail client's object model (its interop package is not to be had
' here): one store holding the default Contacts folder, its contacts, and the active inspector.
' Only the members that the module and the other stand-ins call.
Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlDefaultFolders
        olFolderContacts
    End Enum

    Public Enum OlObjectClass
        olContact
    End Enum

    Public Class Application
        Private ReadOnly m_namespace As New [NameSpace]

        Public Property ActiveInspector As Inspector

        Public Function GetNamespace(ByVal type As String) As [NameSpace]
            Return m_namespace
        End Function
    End Class

    Public Class [NameSpace]
        Private ReadOnly m_contacts As New MAPIFolder With {.Name = "Contacts", _
            .EntryID = "00000000C0A7AC7500000001", .StoreID = "00000000570E0000000001"}

        Public Function GetDefaultFolder(ByVal folderType As OlDefaultFolders) As MAPIFolder
            Return m_contacts
        End Function

        ''' <summary>The folder with these ids in this store, or Nothing.</summary>
        Public Function GetFolderFromID(ByVal entryID As String, ByVal storeID As String) As MAPIFolder
            If m_contacts.EntryID = entryID And m_contacts.StoreID = storeID Then
                Return m_contacts
            End If
            Return Nothing
        End Function
    End Class

    Public Class MAPIFolder
        Public Property Name As String
        Public Property EntryID As String
        Public Property StoreID As String
    End Class

    Public Class Explorer
    End Class

    Public Class Inspector
        Public Property CurrentItem As Object
    End Class

    Public Class ContactItem
        ''' <summary>The folder that holds the contact.</summary>
        Public Property Parent As MAPIFolder
        Public Property FileAs As String = ""
        Public Property FullNameAndCompany As String = ""
        Public Property BusinessFaxNumber As String = ""
        Public Property HomeFaxNumber As String = ""
        Public Property OtherFaxNumber As String = ""
        Public Property Email2Address As String = ""
        Public Property Email2DisplayName As String = ""
        Public Property Email2AddressType As String = ""
        Public Property Email3Address As String = ""
        Public Property Email3DisplayName As String = ""
        Public Property Email3AddressType As String = ""
        Public Property GovernmentIDNumber As String = ""

        Public ReadOnly Property [Class] As OlObjectClass
            Get
                Return OlObjectClass.olContact
            End Get
        End Property

        ''' <summary>How often the contact was saved.</summary>
        Public Property SaveCount As Integer

        Public Sub Save()
            SaveCount += 1
        End Sub
    End Class

End Namespace
