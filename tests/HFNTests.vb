Imports System.IO
Imports Microsoft.Office.Interop.Outlook
Imports HideFaxNumber.HideFaxNumberShared.HFN
Imports Xunit

''' <summary>
''' HFN's two methods through ShowHideFaxOneContact.
''' </summary>
Public Class HFNTests
    Inherits TestBase

    ''' <summary>
    ''' Lists the seven values the assertions compare, in this order: the three fax numbers, then
    ''' the address and display name of the second and third email entries; GovernmentIDNumber and
    ''' the address types are checked on their own.
    ''' </summary>
    Private Shared Function Fields(ByVal c As ContactItem) As String()
        Return {c.BusinessFaxNumber, c.HomeFaxNumber, c.OtherFaxNumber, c.Email2Address, c.Email2DisplayName, _
                c.Email3Address, c.Email3DisplayName}
    End Function

    <Fact>
    Public Sub PrefixMethodLabelsEachValueOnceAndStripsItOnce()
        ' Email2 takes part only when this setting is 1, while Email3 keeps its default and stays
        ' out, so "b@x" is left alone in both directions.
        Store("IncludeEmail2", "1")
        Dim c As New ContactItem With {.BusinessFaxNumber = "1", .HomeFaxNumber = "2", .OtherFaxNumber = "3", _
            .Email2Address = "a@x", .Email2DisplayName = "A", .Email3Address = "b@x"}
        ' Prefix hiding labels each non-empty included field, the fax numbers with the label
        ' passed in and the email fields with "Email@" while EmailAddressPrefix is unset; empty
        ' fields stay empty, and 1 means the contact changed.
        Assert.Equal(1, ShowHideFaxOneContact(c, False, "Fax:", "Prefix"))
        Assert.Equal({"Fax:1", "Fax:2", "Fax:3", "Email@a@x", "Email@A", "b@x", ""}, Fields(c))
        ' A second hide finds every value already labelled and answers 0; showing twice likewise
        ' strips the label only once.
        Assert.Equal(0, ShowHideFaxOneContact(c, False, "Fax:", "Prefix"))
        Assert.Equal(1, ShowHideFaxOneContact(c, True, "Fax:", "Prefix"))
        Assert.Equal({"1", "2", "3", "a@x", "A", "b@x", ""}, Fields(c))
        Assert.Equal(0, ShowHideFaxOneContact(c, True, "Fax:", "Prefix"))
    End Sub

    <Fact>
    Public Sub IncludeSettingsChooseTheFields()
        ' The business fax is left out and Email2, being unset, too; Email3 takes the stored label
        ' instead of the default one.
        Store("IncludeBusinessFax", "0")
        Store("IncludeEmail3", "1")
        Store("EmailAddressPrefix", "X-")
        Dim c As New ContactItem With {.BusinessFaxNumber = "1", .HomeFaxNumber = "2", _
            .Email2Address = "a@x", .Email3Address = "c@x", .Email3DisplayName = "C"}
        ShowHideFaxOneContact(c, False, "Fax:", "Prefix")
        Assert.Equal({"1", "Fax:2", "", "a@x", "", "X-c@x", "X-C"}, Fields(c))
    End Sub

    <Fact>
    Public Sub HiddenMethodSavesTheValuesInTagsAndCopiesThemBack()
        Store("IncludeEmail2", "1")
        Dim c As New ContactItem With {.FileAs = "Ann", .BusinessFaxNumber = "555", .Email2Address = "a@x", _
            .Email2DisplayName = "Ann L", .Email2AddressType = "SMTP"}
        Dim result As Integer
        ' Hiding by the Hidden method shows two boxes titled after ShowHideFaxOneContact; the
        ' helper closes them so the call can return.
        Dim boxes As List(Of String) = BoxesShownBy(Sub() result = ShowHideFaxOneContact(c, False, "Fax:", "Hidden"))
        Assert.Equal({"HideFaxNumber.ShowHideFaxOneContact", "HideFaxNumber.ShowHideFaxOneContact"}, boxes)
        Assert.Equal(1, result)
        Assert.Equal({"", "", "", "", "", "", ""}, Fields(c))
        ' Each hidden value goes into GovernmentIDNumber inside a tag named SS plus its field,
        ' Email2AddressType included, while the fields that Fields lists are emptied.
        Assert.Equal("<SSBusinessFaxNumber>555</SSBusinessFaxNumber><SSEmail2DisplayName>Ann L</SSEmail2DisplayName>" & _
            "<SSEmail2Address>a@x</SSEmail2Address><SSEmail2AddressType>SMTP</SSEmail2AddressType>", c.GovernmentIDNumber)
        ' Showing copies the tagged values back and logs each one it restores.
        Assert.Equal(1, ShowHideFaxOneContact(c, True, "Fax:", "Hidden"))
        Assert.Equal({"555", "", "", "a@x", "Ann L", "", ""}, Fields(c))
        Assert.Equal("SMTP", c.Email2AddressType)
        Assert.Contains("ShowHideFaxOneContact: Restoring Email2Address: a@x", File.ReadAllText(LogFile))
    End Sub

    <Fact>
    Public Sub HiddenMethodAppendsATagReplacesItInPlaceAndStripsTheLabel()
        Dim c As New ContactItem With {.BusinessFaxNumber = "555", .GovernmentIDNumber = "ID9"}
        BoxesShownBy(Sub() ShowHideFaxOneContact(c, False, "Fax:", "Hidden"))
        Assert.Equal("ID9<SSBusinessFaxNumber>555</SSBusinessFaxNumber>", c.GovernmentIDNumber)
        c.BusinessFaxNumber = "Fax:777"
        ' A value already carrying the label is stored as it is, and its tag is replaced in place;
        ' showing then strips the label.
        BoxesShownBy(Sub() ShowHideFaxOneContact(c, False, "Fax:", "Hidden"))
        Assert.Equal("ID9<SSBusinessFaxNumber>Fax:777</SSBusinessFaxNumber>", c.GovernmentIDNumber)
        ShowHideFaxOneContact(c, True, "Fax:", "Hidden")
        Assert.Equal("777", c.BusinessFaxNumber)
    End Sub

    <Fact>
    Public Sub ErrorsEndInTheMethodsMessageBoxAndReturnMinusOne()
        ' An opening tag with no closing one makes the Hidden show fail into one box titled after
        ' that method's routine and the result -1.
        Dim c As New ContactItem With {.GovernmentIDNumber = "<SSBusinessFaxNumber>555"}
        Dim result As Integer
        Assert.Equal({"HideFaxNumber.ShowHideFaxOneContactMethodHidden"}, _
                     BoxesShownBy(Sub() result = ShowHideFaxOneContact(c, True, "Fax:", "Hidden")))
        Assert.Equal(-1, result)
        Store("IncludeBusinessFax", "yes")
        Assert.Equal({"HideFaxNumber.ShowHideFaxOneContactMethodPrefix"}, _
                     BoxesShownBy(Sub() result = ShowHideFaxOneContact(c, False, "Fax:", "Prefix")))
        Assert.Equal(-1, result)
    End Sub

End Class
