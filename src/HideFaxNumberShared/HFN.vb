' Hides and restores the fax numbers on Outlook contacts, and optionally the second and third
' email addresses, using one of two strategies. ShowHideFaxOneContact is the entry point: it takes
' the strategy from an override argument or the "Method" setting and hands the contact to one
' per-contact routine. The prefix routine marks a hidden value by putting a label in front of it
' inside the field itself. The hidden routine copies the value into a tag string kept in the
' contact's GovernmentIDNumber field, using ReadProp and WriteProp, then blanks the field. Both
' routines return 0 for no change, 1 for changed fields and -1 for an error; nothing in this
' module saves the contact.
Imports Microsoft.Office.Interop.Outlook

Imports ElnetoShared

Namespace HideFaxNumberShared
Public Module HFN

    ''' <summary>
    ''' Registry section for every GetSetting lookup below, under the application title from
    ''' YSUtil_GetAppTitle; it is also the section WriteToLog hands to CLog.
    ''' </summary>
    Public Const m_section As String = "HideFaxNumber"
    Public Const m_friendlyName As String = "Hide Fax Numbers"

    ''' <summary>
    ''' Returns the value stored between "&lt;name&gt;" and "&lt;/name&gt;" in the tag string held
    ''' in GovernmentIDNumber, or "" when the name does not occur. For example,
    ''' "&lt;SSHomeFaxNumber&gt;555&lt;/SSHomeFaxNumber&gt;" with name "SSHomeFaxNumber" yields
    ''' "555".
    ''' </summary>
    Private Function ReadProp(ByRef olContactItem As ContactItem, ByRef userPropertyName As String) As String
        Dim ixStart As Integer
        Dim ixEnd As Integer
        Dim strProps As String

        'Extract the property
        ReadProp = ""
        ' GovernmentIDNumber serves as the store for saved values, as a run of
        ' "<name>value</name>" pairs.
        strProps = olContactItem.GovernmentIDNumber
        ' The search ignores case, and the first occurrence of the name anywhere in the string is
        ' used.
        ixStart = InStr(1, strProps, userPropertyName, CompareMethod.Text)
        If ixStart <> 0 Then
            ' Finds the ">" that closes the opening tag. In the example, the name starts at
            ' position 2 and the ">" is at position 17.
            ixEnd = InStr(ixStart + 1, strProps, ">", CompareMethod.Text)
            ' ixStart is reused here to hold the position of the closing "</". In the example that
            ' is position 21.
            ixStart = InStr(ixEnd + 1, strProps, "</", CompareMethod.Text)
            ' Copies the text between the two markers. In the example, Mid(s, 18, 21 - 18) gives
            ' the 3 characters "555".
            ReadProp = Mid$(strProps, ixEnd + 1, ixStart - (ixEnd + 1))
        End If

    End Function

    ''' <summary>
    ''' Stores a value under a name in the GovernmentIDNumber tag string, replacing an existing
    ''' value or appending a new pair. Returns True once the field has been written, and False after
    ''' reporting any error in a message box.
    ''' </summary>
    Private Function WriteProp(ByRef olContactItem As ContactItem, ByRef userPropertyName As String, _
                               ByRef userPropertyValue As String) As Boolean

        Dim sts As String
        Dim ixStart As Integer
        Dim ixEnd As Integer
        Dim strProps As String
        Dim compName As String

        On Error GoTo procError

        'Extract the property
        WriteProp = False
        strProps = olContactItem.GovernmentIDNumber
        ' The name is located with the same case-insensitive, first-match search that ReadProp
        ' uses, so the two functions agree on which pair a name refers to.
        ixStart = InStr(1, strProps, userPropertyName, CompareMethod.Text)
        If ixStart <> 0 Then
            ixEnd = InStr(ixStart + 1, strProps, ">", CompareMethod.Text)
            ixStart = InStr(ixEnd + 1, strProps, "</", CompareMethod.Text)
            compName = Mid$(strProps, ixEnd + 1, ixStart - (ixEnd + 1))
            ' Keeps everything up to and including the ">" and everything from the "</" onwards,
            ' and swaps only the value. For example, "<A>1</A>" written with A = 2 gives Left(s,
            ' 3) "<A>" & "2" & Mid(s, 5) "</A>", which is "<A>2</A>".
            strProps = Left(strProps, ixEnd) & userPropertyValue & Mid(strProps, ixStart)
        Else
            'Overwrite or add the property
            strProps = strProps & "<" & userPropertyName & ">" & userPropertyValue & "</" & userPropertyName & ">"
        End If
        ' The whole rebuilt string is assigned back, so any other stored pairs are kept unchanged.
        olContactItem.GovernmentIDNumber = strProps

        WriteProp = True
        Exit Function

' Any failure leaves WriteProp False. The hidden-method callers test that result before clearing a
' field, so a value is not blanked unless it was stored first.
procError:
        sts = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(sts, vbOKOnly, "HideFaxNumber.WriteProp")
        Exit Function

    End Function

    ''' <summary>
    ''' Prefix strategy. To hide, it puts faxLabel (or, for email, the configured prefix) in front
    ''' of each included, non-empty field that does not already start with it. To show, it strips
    ''' that marker from any field that starts with it. Fields already in the wanted state are left
    ''' alone, so repeating a call changes nothing. Returns 1 if any field was changed, 0 if none
    ''' was, and -1 after an error.
    ''' </summary>
    Private Function ShowHideFaxOneContactMethodPrefix( _
        ByRef olContactItem As Object, _
        ByRef fShow As Boolean, _
        ByRef faxLabel As String) As Integer

        Dim labelLen As Integer
        Dim numLen As Integer
        Dim includeThis As Integer
        Dim ixLine As Integer
        Dim emailPrefix As String
        Dim emailPrefixLen As Integer
        Dim writeNeeded As Integer

        Const funcName = "ShowHideFaxOneContactMethodPrefix"
        ShowHideFaxOneContactMethodPrefix = 0
        ' A Nothing contact returns 0 before the error handler is armed, so no message is shown
        ' for it.
        If olContactItem Is Nothing Then
            Return ShowHideFaxOneContactMethodPrefix
        End If
        On Error GoTo procError

        ' ixLine records the last section reached; the error handler reports it so a failure can
        ' be traced to one field.
        ixLine = 2
        labelLen = Len(faxLabel)
        writeNeeded = 0

        ixLine = 10
        ' Each field is included only when its setting converts to a non-zero integer. The three
        ' fax fields default to "1", so they are included unless the setting is turned off.
        includeThis = CInt(GetSetting(YSUtil_GetAppTitle(), m_section, _
                "IncludeBusinessFax", "1"))
        If includeThis Then
            If olContactItem.BusinessFaxNumber <> "" Then
                If fShow Then
                    ' Show only strips the label when the field actually starts with it, so
                    ' numbers that were never hidden stay as they are.
                    If Left(olContactItem.BusinessFaxNumber, labelLen) = faxLabel Then
                        ' With faxLabel "X-" (labelLen 2) and "X-5551234" (length 9), numLen is 7,
                        ' and Mid(..., 3, 7) returns "5551234".
                        numLen = Len(olContactItem.BusinessFaxNumber) - labelLen
                        olContactItem.BusinessFaxNumber = _
                            Mid(olContactItem.BusinessFaxNumber, labelLen + 1, numLen)
                        writeNeeded = 1
                    End If
                Else
                    ' Hide adds the label only when it is not already there, so hiding twice does
                    ' not give "X-X-5551234".
                    If Left(olContactItem.BusinessFaxNumber, labelLen) <> faxLabel Then
                        olContactItem.BusinessFaxNumber = _
                            faxLabel & olContactItem.BusinessFaxNumber
                        writeNeeded = 1
                    End If
                End If
            End If
        End If

        ixLine = 20
        includeThis = CInt(GetSetting(YSUtil_GetAppTitle(), m_section, _
                "IncludeHomeFax", "1"))
        If includeThis Then
            ' Home fax follows the same show/hide rules as business fax, with its own include
            ' setting.
            If olContactItem.HomeFaxNumber <> "" Then
                If fShow Then
                    If Left(olContactItem.HomeFaxNumber, labelLen) = faxLabel Then
                        numLen = Len(olContactItem.HomeFaxNumber) - labelLen
                        olContactItem.HomeFaxNumber = _
                            Mid(olContactItem.HomeFaxNumber, labelLen + 1, numLen)
                        writeNeeded = 1
                    End If
                Else
                    If Left(olContactItem.HomeFaxNumber, labelLen) <> faxLabel Then
                        olContactItem.HomeFaxNumber = _
                            faxLabel & olContactItem.HomeFaxNumber
                        writeNeeded = 1
                    End If
                End If
            End If
        End If

        ixLine = 30
        includeThis = CInt(GetSetting(YSUtil_GetAppTitle(), m_section, _
                "IncludeOtherFax", "1"))
        If includeThis Then
            ' Other fax follows the same rules again, under the "IncludeOtherFax" setting.
            If olContactItem.OtherFaxNumber <> "" Then
                If fShow Then
                    If Left(olContactItem.OtherFaxNumber, labelLen) = faxLabel Then
                        numLen = Len(olContactItem.OtherFaxNumber) - labelLen
                        olContactItem.OtherFaxNumber = _
                            Mid(olContactItem.OtherFaxNumber, labelLen + 1, numLen)
                        writeNeeded = 1
                    End If
                Else
                    If Left(olContactItem.OtherFaxNumber, labelLen) <> faxLabel Then
                        olContactItem.OtherFaxNumber = _
                            faxLabel & olContactItem.OtherFaxNumber
                        writeNeeded = 1
                    End If
                End If
            End If
        End If

        'We have to truncate in order to get an accurate comparison
        emailPrefix = GetSetting(YSUtil_GetAppTitle(), m_section, _
                "EmailAddressPrefix", "Email@")
        ' Email fields compare only as many leading characters as the prefix is long. The prefix
        ' comes from the "EmailAddressPrefix" setting and defaults to "Email@".
        emailPrefixLen = Len(emailPrefix)

        ixLine = 40
        includeThis = CInt(GetSetting(YSUtil_GetAppTitle(), m_section, _
                "IncludeEmail2", "0"))
        ' The email fields default to "0", so they are skipped unless the setting is enabled.
        If includeThis Then
            If fShow Then
                ' The address decides whether the email counts as hidden. The display name is
                ' stripped separately, and only if it also carries the prefix.
                If Left(olContactItem.Email2Address, emailPrefixLen) = emailPrefix Then
                    If Left(olContactItem.Email2DisplayName, emailPrefixLen) = emailPrefix Then
                        numLen = Len(olContactItem.Email2DisplayName) - emailPrefixLen
                        olContactItem.Email2DisplayName = _
                            Mid(olContactItem.Email2DisplayName, emailPrefixLen + 1, numLen)
                    End If
                    ' The address is always stripped once its prefix has matched, and that alone
                    ' marks the contact as changed.
                    numLen = Len(olContactItem.Email2Address) - emailPrefixLen
                    olContactItem.Email2Address = _
                        Mid(olContactItem.Email2Address, emailPrefixLen + 1, numLen)
                    writeNeeded = 1
                End If
            Else
                ' Hide needs a non-empty address. When it applies, both the display name and the
                ' address get the prefix, so a later show can strip both.
                If olContactItem.Email2Address <> "" Then
                    If Left(olContactItem.Email2Address, emailPrefixLen) <> emailPrefix Then
                        olContactItem.Email2DisplayName = _
                            emailPrefix & olContactItem.Email2DisplayName
                        olContactItem.Email2Address = _
                            emailPrefix & olContactItem.Email2Address
                        writeNeeded = 1
                    End If
                End If
            End If
        End If

        'Email3
        ixLine = 50
        includeThis = CInt(GetSetting(YSUtil_GetAppTitle(), m_section, _
                "IncludeEmail3", "0"))
        ' Email3 repeats the Email2 logic under its own setting. The finer ixLine steps (51 to 58)
        ' show in the error message which property access failed.
        If includeThis Then
            If fShow Then
                ixLine = 51
                If Left(olContactItem.Email3Address, emailPrefixLen) = emailPrefix Then
                    ixLine = 52
                    If Left(olContactItem.Email3DisplayName, emailPrefixLen) = emailPrefix Then
                        numLen = Len(olContactItem.Email3DisplayName) - emailPrefixLen
                        olContactItem.Email3DisplayName = _
                            Mid(olContactItem.Email3DisplayName, emailPrefixLen + 1, numLen)
                    End If
                    ixLine = 53
                    numLen = Len(olContactItem.Email3Address) - emailPrefixLen
                    olContactItem.Email3Address = _
                        Mid(olContactItem.Email3Address, emailPrefixLen + 1, numLen)
                    ixLine = 54
                    writeNeeded = 1
                End If
            Else
                ixLine = 55
                If olContactItem.Email3Address <> "" Then
                    If Left(olContactItem.Email3Address, emailPrefixLen) <> emailPrefix Then
                        ixLine = 56
                        olContactItem.Email3DisplayName = _
                            emailPrefix & olContactItem.Email3DisplayName
                        ixLine = 57
                        olContactItem.Email3Address = _
                            emailPrefix & olContactItem.Email3Address
                        ixLine = 58
                        writeNeeded = 1
                    End If
                End If
            End If
        End If

        ' The result is 1 when at least one field was rewritten and 0 otherwise; saving the
        ' contact is left to the caller.
        ShowHideFaxOneContactMethodPrefix = writeNeeded
        Exit Function

' Reports the last section reached, plus the contact's FullNameAndCompany when a contact exists.
' It then returns -1 and clears the error, so the failure does not propagate to the caller.
procError:
        Dim sts As String
        If Not olContactItem Is Nothing Then
            sts = "Error occurred in show-hide fax.  LastLineNumber: " & ixLine _
                    & "  Contact: " & olContactItem.FullNameAndCompany _
                    & "  Reason: " & Err.Description
            YSUtil_MsgBox(sts, vbOKOnly, "HideFaxNumber.ShowHideFaxOneContactMethodPrefix")
        Else
            sts = "Error occurred at " & ixLine & ".  Reason: " & Err.Description
            YSUtil_MsgBox(sts, vbOKOnly, "HideFaxNumber.ShowHideFaxOneContactMethodPrefix")
        End If
        ShowHideFaxOneContactMethodPrefix = -1
        Err.Clear()
        Exit Function

    End Function

    ''' <summary>
    ''' Hidden strategy. To hide, it copies each included, non-blank field into the
    ''' GovernmentIDNumber tag string under an "SS"-prefixed name, then blanks the field. To show,
    ''' it reads those stored values back into the fields. Steps are written to the log, and each
    ''' field being hidden is announced in a message box. Returns 1 if any field was changed, 0 if
    ''' none was, and -1 after an error.
    ''' </summary>
    Private Function ShowHideFaxOneContactMethodHidden( _
        ByRef olContactItem As Object, _
        ByRef fShow As Boolean, _
        ByRef faxLabel As String) As Integer

        Dim sts As String
        Dim labelLen As Integer
        Dim numLen As Integer
        Dim includeThis As Integer
        Dim ixLine As Integer
        Dim writeNeeded As Integer
        Dim email2DisplayName As String
        Dim email2Address As String
        Dim email2AddressType As String
        Dim email3DisplayName As String
        Dim email3Address As String
        Dim email3AddressType As String

        Const funcName = "ShowHideFaxOneContactMethodHidden"
        ShowHideFaxOneContactMethodHidden = 0
        ' As in the prefix routine, Nothing gives 0 without reaching the error handler.
        If olContactItem Is Nothing Then
            Return ShowHideFaxOneContactMethodHidden
        End If
        On Error GoTo procError

        ixLine = 2
        labelLen = Len(faxLabel)
        writeNeeded = 0

        ixLine = 10
        includeThis = CInt(GetSetting(YSUtil_GetAppTitle(), m_section, _
                "IncludeBusinessFax", "1"))
        If includeThis Then
            If fShow Then
                ' The current value is logged before being replaced, so the log shows both the old
                ' and the restored number.
                Call WriteToLog("olContactItem.BusinessFaxNumber: " _
                & olContactItem.BusinessFaxNumber, vbOKOnly, "ShowHideFaxOneContact")
                ixLine = 12
                Dim origFaxNumber As String
                ' The stored value is trimmed, so a stored value made only of spaces counts as
                ' absent and leaves the field alone.
                origFaxNumber = Trim(ReadProp(olContactItem, "SSBusinessFaxNumber"))
                Call WriteToLog("SSBusinessFaxNumber: " & origFaxNumber, _
                    vbOKOnly, "ShowHideFaxOneContact")
                If origFaxNumber <> "" Then
                    ' A stored value that still begins with faxLabel has the label stripped before
                    ' it is restored.
                    If Left(origFaxNumber, labelLen) = faxLabel Then
                        numLen = Len(origFaxNumber) - labelLen
                        Call WriteToLog("New Fax Number: " & _
                            Mid(origFaxNumber, labelLen + 1, numLen), _
                            vbOKOnly, "ShowHideFaxOneContact")
                        origFaxNumber = Mid(origFaxNumber, labelLen + 1, numLen)
                        writeNeeded = 1
                    End If
                    ' The stored value overwrites whatever the field holds now. The stored pair
                    ' itself is not removed, so a later show restores the same value again.
                    olContactItem.BusinessFaxNumber = origFaxNumber
                    Call WriteToLog("Restoring origFaxNumber: " & origFaxNumber, _
                        vbOKOnly, "ShowHideFaxOneContact")
                    ' writeNeeded is set to 1 whenever a stored value exists, even when the field
                    ' already held that value.
                    writeNeeded = 1
                End If
            Else
                ' Fields that are blank after trimming are not stored, which keeps an earlier
                ' saved value from being overwritten with blank text.
                If Trim(olContactItem.BusinessFaxNumber) <> "" Then
                    ' One message box appears for every field hidden, so a batch over many
                    ' contacts pauses once per field.
                    Call YSUtil_MsgBox("Hiding fax for " & olContactItem.FileAs _
                        & ": " & olContactItem.BusinessFaxNumber, , _
                        "HideFaxNumber.ShowHideFaxOneContact")
                    Dim writeRC As Boolean
                    ' WriteProp replaces any earlier stored value under the same name, so hiding
                    ' again after a show keeps only the latest number.
                    writeRC = WriteProp(olContactItem, "SSBusinessFaxNumber", olContactItem.BusinessFaxNumber)
                    If writeRC Then
                        ' The field is cleared only after the value has been stored, so a failed
                        ' store never loses the number.
                        olContactItem.BusinessFaxNumber = ""
                        writeNeeded = 1
                    End If
                End If
            End If
        End If

        ixLine = 20
        includeThis = CInt(GetSetting(YSUtil_GetAppTitle(), m_section, _
                "IncludeHomeFax", "1"))
        ' Home fax uses the same store-and-clear and restore steps under the "SSHomeFaxNumber"
        ' name.
        If includeThis Then
            If fShow Then
                Call WriteToLog("olContactItem.HomeFaxNumber: " _
                & olContactItem.HomeFaxNumber, vbOKOnly, "ShowHideFaxOneContact")
                ixLine = 22
                Dim origFaxNumber As String
                origFaxNumber = Trim(ReadProp(olContactItem, "SSHomeFaxNumber"))
                Call WriteToLog("SSHomeFaxNumber: " & origFaxNumber, _
                    vbOKOnly, "ShowHideFaxOneContact")
                If origFaxNumber <> "" Then
                    If Left(origFaxNumber, labelLen) = faxLabel Then
                        numLen = Len(origFaxNumber) - labelLen
                        Call WriteToLog("New Fax Number: " & _
                            Mid(origFaxNumber, labelLen + 1, numLen), _
                            vbOKOnly, "ShowHideFaxOneContact")
                        origFaxNumber = Mid(origFaxNumber, labelLen + 1, numLen)
                        writeNeeded = 1
                    End If
                    olContactItem.HomeFaxNumber = origFaxNumber
                    Call WriteToLog("Restoring origFaxNumber: " & origFaxNumber, _
                        vbOKOnly, "ShowHideFaxOneContact")
                    writeNeeded = 1
                End If
            Else
                If Trim(olContactItem.HomeFaxNumber) <> "" Then
                    Call YSUtil_MsgBox("Hiding fax for " & olContactItem.FileAs _
                        & ": " & olContactItem.HomeFaxNumber, , _
                        "HideFaxNumber.ShowHideFaxOneContact")
                    Dim writeRC As Boolean
                    writeRC = WriteProp(olContactItem, "SSHomeFaxNumber", olContactItem.HomeFaxNumber)
                    If writeRC Then
                        olContactItem.HomeFaxNumber = ""
                        writeNeeded = 1
                    End If
                End If
            End If
        End If

        ixLine = 30
        includeThis = CInt(GetSetting(YSUtil_GetAppTitle(), m_section, _
                "IncludeOtherFax", "1"))
        ' Other fax does the same under the "SSOtherFaxNumber" name.
        If includeThis Then
            If fShow Then
                Call WriteToLog("olContactItem.OtherFaxNumber: " _
                & olContactItem.OtherFaxNumber, vbOKOnly, _
                "ShowHideFaxOneContact")
                ixLine = 32
                Dim origFaxNumber As String
                origFaxNumber = Trim(ReadProp(olContactItem, _
                    "SSOtherFaxNumber"))
                Call WriteToLog("SSOtherFaxNumber: " & origFaxNumber, _
                    vbOKOnly, "ShowHideFaxOneContact")
                If origFaxNumber <> "" Then
                    If Left(origFaxNumber, labelLen) = faxLabel Then
                        numLen = Len(origFaxNumber) - labelLen
                        Call WriteToLog("New Fax Number: " & _
                            Mid(origFaxNumber, labelLen + 1, numLen), _
                            vbOKOnly, "ShowHideFaxOneContact")
                        origFaxNumber = Mid(origFaxNumber, labelLen + 1, numLen)
                        writeNeeded = 1
                    End If
                    olContactItem.OtherFaxNumber = origFaxNumber
                    Call WriteToLog("Restoring origFaxNumber: " & origFaxNumber, _
                        vbOKOnly, "ShowHideFaxOneContact")
                    writeNeeded = 1
                End If
            Else
                If Trim(olContactItem.OtherFaxNumber) <> "" Then
                    Call YSUtil_MsgBox("Hiding fax for " & olContactItem.FileAs _
                        & ": " & olContactItem.OtherFaxNumber, , _
                        "HideFaxNumber.ShowHideFaxOneContact")
                    Dim writeRC As Boolean
                    writeRC = WriteProp(olContactItem, "SSOtherFaxNumber", _
                        olContactItem.OtherFaxNumber)
                    If writeRC Then
                        olContactItem.OtherFaxNumber = ""
                        writeNeeded = 1
                    End If
                End If
            End If
        End If

        ixLine = 40
        includeThis = CInt(GetSetting(YSUtil_GetAppTitle(), m_section, _
                "IncludeEmail2", "0"))
        If includeThis Then
            If fShow Then
                Call WriteToLog("olContactItem.Email2DisplayName: " _
                    & olContactItem.Email2DisplayName, vbOKOnly, _
                    "ShowHideFaxOneContact")
                Call WriteToLog("olContactItem.Email2Address: " _
                    & olContactItem.Email2Address, vbOKOnly, _
                    "ShowHideFaxOneContact")
                Call WriteToLog("olContactItem.Email2AddressType: " _
                    & olContactItem.Email2AddressType, vbOKOnly, _
                    "ShowHideFaxOneContact")
                ixLine = 42
                ' Display name, address and address type are read back as a group; the stored
                ' address alone decides whether the group is restored.
                email2DisplayName = Trim(ReadProp(olContactItem, "SSEmail2DisplayName"))
                email2Address = Trim(ReadProp(olContactItem, "SSEmail2Address"))
                email2AddressType = Trim(ReadProp(olContactItem, "SSEmail2AddressType"))
                Call WriteToLog("SSEmail2DisplayName: " & email2DisplayName, _
                    vbOKOnly, "ShowHideFaxOneContact")
                Call WriteToLog("SSEmail2Address: " & email2Address, _
                    vbOKOnly, "ShowHideFaxOneContact")
                Call WriteToLog("SSEmail2AddressType: " & email2AddressType, _
                    vbOKOnly, "ShowHideFaxOneContact")
                ' With no stored address, the email fields are left untouched, even if a stored
                ' display name exists.
                If email2Address <> "" Then
                    olContactItem.Email2DisplayName = email2DisplayName
                    olContactItem.Email2Address = email2Address
                    olContactItem.Email2AddressType = email2AddressType
                    Call WriteToLog("Restoring Email2DisplayName: " & email2DisplayName, _
                        vbOKOnly, "ShowHideFaxOneContact")
                    Call WriteToLog("Restoring Email2Address: " & email2Address, _
                        vbOKOnly, "ShowHideFaxOneContact")
                    Call WriteToLog("Restoring Email2AddressType: " & email2AddressType, _
                        vbOKOnly, "ShowHideFaxOneContact")
                    writeNeeded = 1
                End If
            Else
                If Trim(olContactItem.Email2Address) <> "" Then
                    Call YSUtil_MsgBox("Hiding email for " & olContactItem.FileAs _
                        & ": " & olContactItem.Email2Address, , _
                        "HideFaxNumber.ShowHideFaxOneContact")
                    Dim writeRC As Boolean
                    Dim writeRCx As Boolean
                    ' The three values are stored in a fixed order, and each write runs only if
                    ' the one before it succeeded.
                    writeRC = WriteProp(olContactItem, "SSEmail2DisplayName", olContactItem.Email2DisplayName)
                    If writeRC Then
                        writeRCx = WriteProp(olContactItem, "SSEmail2Address", olContactItem.Email2Address)
                        If writeRCx Then
                            writeRC = WriteProp(olContactItem, "SSEmail2AddressType", olContactItem.Email2AddressType)
                            If writeRC Then
                                ' The three email fields are cleared only after all three writes
                                ' succeed. If a write fails partway, the contact keeps its email
                                ' while the tag string may already hold some of the pairs.
                                olContactItem.Email2DisplayName = ""
                                olContactItem.Email2Address = ""
                                olContactItem.Email2AddressType = ""
                                writeNeeded = 1
                            End If
                        End If
                    End If
                End If
            End If
        End If

        'Email3
        ixLine = 50
        includeThis = CInt(GetSetting(YSUtil_GetAppTitle(), m_section, _
                "IncludeEmail3", "0"))
        ' Email3 mirrors the Email2 store-and-restore steps under its own "SSEmail3" names and the
        ' "IncludeEmail3" setting.
        If includeThis Then
            If fShow Then
                Call WriteToLog("olContactItem.Email3DisplayName: " _
                    & olContactItem.Email3DisplayName, vbOKOnly, _
                    "ShowHideFaxOneContact")
                Call WriteToLog("olContactItem.Email3Address: " _
                    & olContactItem.Email3Address, vbOKOnly, _
                    "ShowHideFaxOneContact")
                Call WriteToLog("olContactItem.Email3AddressType: " _
                    & olContactItem.Email3AddressType, vbOKOnly, _
                    "ShowHideFaxOneContact")
                ixLine = 52
                email3DisplayName = Trim(ReadProp(olContactItem, "SSEmail3DisplayName"))
                email3Address = Trim(ReadProp(olContactItem, "SSEmail3Address"))
                email3AddressType = Trim(ReadProp(olContactItem, "SSEmail3AddressType"))
                Call WriteToLog("SSEmail3DisplayName: " & email3DisplayName, _
                    vbOKOnly, "ShowHideFaxOneContact")
                Call WriteToLog("SSEmail3Address: " & email3Address, _
                    vbOKOnly, "ShowHideFaxOneContact")
                Call WriteToLog("SSEmail3AddressType: " & email3AddressType, _
                    vbOKOnly, "ShowHideFaxOneContact")
                If email3Address <> "" Then
                    olContactItem.Email3DisplayName = email3DisplayName
                    olContactItem.Email3Address = email3Address
                    olContactItem.Email3AddressType = email3AddressType
                    Call WriteToLog("Restoring Email3DisplayName: " & email3DisplayName, _
                        vbOKOnly, "ShowHideFaxOneContact")
                    Call WriteToLog("Restoring Email3Address: " & email3Address, _
                        vbOKOnly, "ShowHideFaxOneContact")
                    Call WriteToLog("Restoring Email3AddressType: " & email3AddressType, _
                        vbOKOnly, "ShowHideFaxOneContact")
                    writeNeeded = 1
                End If
            Else
                If Trim(olContactItem.Email3Address) <> "" Then
                    Call YSUtil_MsgBox("Hiding email for " & olContactItem.FileAs _
                        & ": " & olContactItem.Email3Address, , _
                        "HideFaxNumber.ShowHideFaxOneContact")
                    Dim writeRC As Boolean
                    Dim writeRCx As Boolean
                    writeRC = WriteProp(olContactItem, "SSEmail3DisplayName", olContactItem.Email3DisplayName)
                    If writeRC Then
                        writeRCx = WriteProp(olContactItem, "SSEmail3Address", olContactItem.Email3Address)
                        If writeRCx Then
                            writeRC = WriteProp(olContactItem, "SSEmail3AddressType", olContactItem.Email3AddressType)
                            If writeRC Then
                                olContactItem.Email3DisplayName = ""
                                olContactItem.Email3Address = ""
                                olContactItem.Email3AddressType = ""
                                writeNeeded = 1
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Returns 1 if any field was restored or hidden, otherwise 0.
        ShowHideFaxOneContactMethodHidden = writeNeeded
        Exit Function

' Same reporting as the prefix routine: it gives the section and the contact, returns -1 and
' clears the error.
procError:
        If Not olContactItem Is Nothing Then
            sts = "Error occurred in show-hide fax.  LastLineNumber: " & ixLine _
                    & "  Contact: " & olContactItem.FullNameAndCompany _
                    & "  Reason: " & Err.Description
            YSUtil_MsgBox(sts, vbOKOnly, "HideFaxNumber.ShowHideFaxOneContactMethodHidden")
        Else
            sts = "Error occurred at " & ixLine & ".  Reason: " & Err.Description
            YSUtil_MsgBox(sts, vbOKOnly, "HideFaxNumber.ShowHideFaxOneContactMethodHidden")
        End If
        ShowHideFaxOneContactMethodHidden = -1
        Err.Clear()
        Exit Function

    End Function

    ''' <summary>
    ''' Public entry point. It chooses the strategy and returns that routine's result unchanged: 0
    ''' for no change, 1 for changed fields, -1 for an error. The fields are changed in memory only;
    ''' the caller must save the contact for the change to persist.
    ''' </summary>
    Public Function ShowHideFaxOneContact( _
			  ByRef olContactItem As ContactItem, _
			  ByRef fShow As Boolean, _
			  ByRef faxLabel As String, _
			  Optional ByRef methodOverride As String = "") As Integer

        Dim method As String
        ' A non-empty override takes priority over the stored "Method" setting, which defaults to
        ' "Prefix".
        If methodOverride <> "" Then
            method = methodOverride
        Else
            method = GetSetting(YSUtil_GetAppTitle(), m_section, "Method", "Prefix")
        End If

        ' Only the exact text "Prefix" selects the prefix strategy; any other value, including a
        ' misspelling, goes to the hidden strategy.
        If method = "Prefix" Then
            Return ShowHideFaxOneContactMethodPrefix(olContactItem, fShow, faxLabel)
        Else
            Return ShowHideFaxOneContactMethodHidden(olContactItem, fShow, faxLabel)
        End If

    End Function

    ''' <summary>
    ''' Sends one message to a new CLog instance, using m_section as the section, the title as the
    ''' caller's tag and the message text. It keeps the MsgBox-style signature of its callers, but
    ''' the buttons value is not passed on.
    ''' </summary>
    Private Sub WriteToLog(ByRef msg As String, ByRef buttons As MsgBoxStyle, _
                       ByRef title As String)

        Dim myLog As New CLog
        Const overwriteMode = False

        ' The constant False is passed as the fourth argument, overwriteMode, on every call.
        myLog.SaveMessage(m_section, title, msg, overwriteMode)
        myLog = Nothing

    End Sub

End Module
End Namespace
