' Finds every CLSID and Interface key whose TypeLib subkey names a selected type library, for the
' windowed part of the tool. callSearchReferenzes_NEW walks the selected TypeLibEntry objects, and
' searchReferenzes_NEW passes each GUID on. The first searchGuid picks the key roots from bOs64Bit
' and bOs32Bit, and the second scans one root and adds the matches. All results go into one
' RegistrySubKeyCol passed down ByRef. Each Id is the collection's count at the time, so the keys
' stay distinct.
Imports Microsoft.Win32

Module basRegistryFunctions
#Region "Registry durchsuchen Windows"
    ''' <summary>
    ''' Returns Nothing when the user cancels or HKEY_CLASSES_ROOT cannot be read, and an empty
    ''' collection when the list is empty. On any other exception it logs the message and returns
    ''' whatever was collected before it.
    ''' </summary>
    Function callSearchReferenzes_NEW(lstTypeLibEntryCol As TypeLibEntryCol, ValueArchitectureQuestion As basEnum.ReturnValueArchitectureQuestion)
        Dim RegB As RegistryKey 'RegistryKey-Objekt
        Dim RegSubKeyColReturn As New RegistrySubKeyCol    'Collection von den Registryeinträgen
        Try
            If lstTypeLibEntryCol.Count() > 0 Then
                For Each TypeLibEntry As TypeLibEntry In lstTypeLibEntryCol   'für jeden Registry-Eintrag
                    If TypeLibEntry.IsSelected = False Then
                        Continue For
                    End If

                    'Objekt klassen-root
                    Try
                        RegB = Registry.ClassesRoot
                    Catch SecEx As System.Security.SecurityException
                        Dim sMessage As String = My.Resources.m003
                        abaMessage(abaReplace(sMessage, "HKEY_CLASSES_ROOT"), "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                        Return Nothing
                    End Try
                    ' Both ok and problem run the same search, because that search takes only the
                    ' entry's GUID and the bOs flags.
                    Select Case ValueArchitectureQuestion
                        Case basEnum.ReturnValueArchitectureQuestion.ok
                            searchReferenzes_NEW(Nothing, TypeLibEntry, RegSubKeyColReturn)  'in CLSID suchen
                        Case basEnum.ReturnValueArchitectureQuestion.problem
                            Using RegInterface As RegistryKey = RegB.OpenSubKey("Interface")
                                searchReferenzes_NEW(RegInterface, TypeLibEntry, RegSubKeyColReturn)  'in CLSID suchen
                            End Using
                        Case basEnum.ReturnValueArchitectureQuestion.cancel
                            Return Nothing
                    End Select
                    ' After the references, the type library's own key is added, so it is listed
                    ' and deleted along with them; Name stays unset here.
                    Dim RegistrySubKey As New RegistrySubKey   'DataObject erstellen
                    RegistrySubKey.Key = "HKEY_CLASSES_ROOT\" + TypeLibEntry.Path
                    RegistrySubKey.GUID = TypeLibEntry.GUID
                    RegistrySubKey.Id = RegSubKeyColReturn.Count
                    writeLog(RegistrySubKey.Name)
                    RegistrySubKey.IsSelected = True    'auf true setzen
                    RegSubKeyColReturn.Add(RegistrySubKey)  'Objekt in Collection schreiben
                Next
                RegB.Close()
                RegB = Nothing
                Return RegSubKeyColReturn
            Else    'Wenn noch kein Path ausgewählt ist
                'Messagebox ausgeben
                abaMessage(My.Resources.m006, "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            End If
        Catch ex As Exception
            writeLog(ex.Message)
        End Try
        Return RegSubKeyColReturn
    End Function
#Region "Neu"

    Sub searchReferenzes_NEW(reg As RegistryKey, selectetItem As TypeLibEntry, ByRef RegSubKeyCol As RegistrySubKeyCol)
        Cursor.Current = Cursors.WaitCursor
        Dim sguid As String
        sguid = selectetItem.GUID
        Try
            searchGuid(sguid, RegSubKeyCol)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Sub searchGuid(guid As String, ByRef RegSubKeyCol As RegistrySubKeyCol)
        Dim rk As RegistryKey = Registry.ClassesRoot
        Dim sSubKeys As New List(Of String)
        ' With neither flag set, the list stays empty and nothing is found. On 64-bit, the
        ' Wow6432Node roots are searched first, so their matches get the lower Ids.
        If bOs64Bit Then
            sSubKeys.Add("Wow6432Node\CLSID")
            sSubKeys.Add("Wow6432Node\Interface")
            sSubKeys.Add("CLSID")
            sSubKeys.Add("Interface")
        ElseIf bOs32Bit Then
            sSubKeys.Add("CLSID")
            sSubKeys.Add("Interface")
        End If

        Try
            For Each key As String In sSubKeys
                ' OpenSubKey gives Nothing for a root that does not exist, and the overload below
                ' returns at once in that case.
                Using regRoot As RegistryKey = rk.OpenSubKey(key)
                    searchGuid(regRoot, guid, "TypeLib", "", RegSubKeyCol)
                End Using
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Sub searchGuid(reg As RegistryKey, guid As String, searchNode As String, searchValue As String, ByRef RegSubKeyCol As RegistrySubKeyCol)
        Dim sb As New System.Text.StringBuilder
        If reg Is Nothing Then
            Return
        End If
        Try
            For Each sTypeLibGUID As String In reg.GetSubKeyNames()
                ' Each child of the root is a CLSID or interface key; only those that have a
                ' searchNode subkey are checked.
                Dim regObj As RegistryKey = reg.OpenSubKey(String.Format("{0}\{1}", sTypeLibGUID, searchNode))
                Dim regLABEL As RegistryKey
                If regObj Is Nothing Then
                    Continue For
                End If
                If regObj.GetValueNames.Contains(searchValue) Then
                    ' The whole string must match, so the GUID's braces and format must agree with
                    ' the TypeLib key name; case is ignored, as registry key names ignore it.
                    If String.Compare(regObj.GetValue(searchValue).ToString, guid, True) = 0 Then
                        regLABEL = reg.OpenSubKey(String.Format("{0}", sTypeLibGUID))
                        Dim RegistrySubKey As New RegistrySubKey   'DataObject erstellen
                        ' Strips the searchNode part, ignoring case, so the entry names the CLSID
                        ' or interface key itself. For example,
                        ' HKEY_CLASSES_ROOT\CLSID\{A}\TypeLib becomes HKEY_CLASSES_ROOT\CLSID\{A}.
                        RegistrySubKey.Key = Replace(regObj.Name, "\" + searchNode, "", Compare:=CompareMethod.Text)
                        RegistrySubKey.GUID = sTypeLibGUID
                        RegistrySubKey.Id = RegSubKeyCol.Count
                        sb.AppendLine(regObj.Name)

                        If regLABEL IsNot Nothing Then
                            ' The label is the default value of that CLSID or interface key, or
                            ' empty when it has none.
                            RegistrySubKey.Name = regLABEL.GetValue("", "").ToString    'aus der GUID den Namen auslesen
                            regLABEL.Close()
                        End If
                        RegistrySubKey.IsSelected = True    'auf true setzen
                        RegSubKeyCol.Add(RegistrySubKey)  'Objekt in Collection schreiben
                    End If
                End If
                regObj.Close()
            Next
            ' The matched key names are logged once per root, and only when the scan finishes
            ' without error. Failures are logged and rethrown to callSearchReferenzes_NEW.
            writeLog(sb.ToString)
        Catch ex As Exception
            writeLog(ex.Message)
            Throw
        End Try

    End Sub
#End Region

#End Region

End Module
