Imports COM_Server_deregistrieren.basEnum
Imports Microsoft.Win32
Imports System.Threading

''' <summary>
''' Console mode with no dialogs. Filter must be set before Main runs, because String.Contains
''' throws ArgumentNullException on Nothing.
''' </summary>
Public Class ConsoleAutoDel
    Public RegSubKeyCol As RegistrySubKeyCol
    Public Filter As String
    ' AllocConsole (Win32-Funktion) weist einer Konsolenanwendung eine Konsole zu.
    Declare Function AllocConsole Lib "kernel32" () As Integer
    ' FreeConsole (Win32-Funktion) gibt die von AllocConsole zugewiesene Konsole frei.
    Declare Function FreeConsole Lib "kernel32" () As Integer

    ''' <summary>
    ''' Deletion works only on RegSubKeyCol as filled by the search, so the steps must run in this
    ''' order.
    ''' </summary>
    Sub Main()
        'Hauptfunktion
        '1. Typlibraries auslesen
        '2. Filter auswerten
        '3. Ermittelte Typlibraries in Collection schreiben
        '4. Referenzen in der Registry durchsuchen
        '5. Referenzen Löschen

        AllocConsole()

        RegSubKeyCol = New RegistrySubKeyCol

        Console.WriteLine("Musterfirma COM-Server-Tool für Konsole written by M.Mustermann")
        Console.WriteLine()
        Console.WriteLine("Suche TypeLibraries...")
        Console.WriteLine()
        ' Used as a flag: it becomes 1 once any library matches the filter.
        Dim iFound As Integer    'LVL für die Bearbeitung des Limit's
        Dim lstTypeLibEntryCol As New TypeLibEntryCol
        lstTypeLibEntryCol = getTypeLibraries4Console()  'Methode - Auslesen und Löschen--------------------------------
        'Filter auswerten
        'Collection durchlaufen und mit Filter checken

        iFound = 0

        For Each TypeLibEntry As TypeLibEntry In lstTypeLibEntryCol
            ' Case-sensitive substring match on the entry's text. An empty Filter selects every
            ' library.
            If TypeLibEntry.ToString.Contains(Filter) Then
                TypeLibEntry.IsSelected = True
                Console.WriteLine("{0}", TypeLibEntry.ToString())
                iFound = 1
            End If
        Next
        'Ergebnis iFound auswerten
        If iFound <= 0 Then
            Console.WriteLine("Keine TypLibraries vorhanden. Programm wird beendet.")
            ' Pause so the message can be read before the window closes.
            Thread.Sleep(3000)
            FreeConsole()
            Exit Sub
        End If

        Console.WriteLine()
        'Hierfür muss RegSubKeyCol gefüllt werden, mit den Referenzen. Die Suche userseitig ist erledigt.
        'Folglich muss lstRegSubKeyCol beim Löschen auch nicht als Parameter übergeben werden

        Console.WriteLine("Suche Verweise in der Registry...")
        Console.WriteLine()

        'ByVal als Fehler, da sonst die Vorlage kaputt gehen könnte...canceln deswegen ggf. nicht möglich
        callSearchReferenzes(lstTypeLibEntryCol)
        Console.WriteLine()
        Console.WriteLine("Suche fertig...")
        Console.WriteLine()

        Console.WriteLine("Lösche Verweise...")
        Console.WriteLine()

        callDeleteRefences()
        Console.WriteLine()
        Console.WriteLine("Löschen fertig...")
        Console.WriteLine()
        'Pause!!!
        Thread.Sleep(5000)
        FreeConsole()
        Return

    End Sub


#Region "Console sub"
    ''' <summary>
    ''' Builds one entry per version subkey under each HKCR\TypeLib\{GUID}. Entries the collection
    ''' already contains are skipped.
    ''' </summary>
    Function getTypeLibraries4Console() As TypeLibEntryCol
        Dim TypeLibEntry As TypeLibEntry
        'TypeLibEntry
        Dim ColTypeLibEntry As TypeLibEntryCol
        If ColTypeLibEntry IsNot Nothing Then
            ColTypeLibEntry.Clear()
        Else
            ColTypeLibEntry = New TypeLibEntryCol
        End If

        'regKey auf Default
        Dim key As RegistryKey = Nothing
        key = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("TypeLib")

        'Ebene1
        Dim regObj As RegistryKey

        'Key, Name
        For Each sTlbGuid As String In key.GetSubKeyNames()
            regObj = key.OpenSubKey(sTlbGuid)

            For Each sTlbVersion As String In regObj.GetSubKeyNames()
                TypeLibEntry = New TypeLibEntry(sTlbGuid, sTlbVersion)
                'Wenn die Treffermeldung - Nein - ausgelöst wird, muss diese unterdrückt werden
                If ColTypeLibEntry.Contains(TypeLibEntry) = False Then
                    ColTypeLibEntry.Add(TypeLibEntry)
                End If
            Next
            regObj.Close()
            regObj = Nothing
        Next
        'Wenn der Baum komplett reingesetzt wurde
        key.Close()
        key = Nothing
        Return ColTypeLibEntry
    End Function

    ''' <summary>
    ''' Same flow as callSearchReferenzes_NEW, but without prompts. The architecture comes from
    ''' checkOsArchitectureConsole. An exception discards everything collected, so nothing is
    ''' deleted afterwards.
    ''' </summary>
    Sub callSearchReferenzes(ByVal lstTypeLibEntryCol As TypeLibEntryCol)

        Dim RegB As RegistryKey 'RegistryKey-Objekt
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
                        Exit Sub
                    End Try
                    ' Bit64 and Bit32 run the same search, because the views are chosen again
                    ' inside searchGuid. undefined stops the whole search.
                    Select Case checkOsArchitectureConsole()
                        Case basEnum.ReturnValueOsArchitecture.Bit64
                            'Fall für TypeLibraries mit der ersten abfrage!!!!!!!!!!!!!
                            'In CLSID suchen
                            searchReferenzes(Nothing, TypeLibEntry)  'in CLSID suchen
                        Case basEnum.ReturnValueOsArchitecture.Bit32
                            'Fall für TypeLibraries mit der zweiten Abfrage!!!!!!!!!!!!!!!!!!!!!!!!!!!!!
                            'In Interface suchen
                            Using RegInterface As RegistryKey = RegB.OpenSubKey("Interface")
                                searchReferenzes(RegInterface, TypeLibEntry)
                            End Using
                        Case basEnum.ReturnValueOsArchitecture.undefined
                            Exit Sub
                    End Select
                    Dim RegistrySubKey As New RegistrySubKey   'DataObject erstellen
                    ' Added after its references, so the TypeLib key itself is deleted last.
                    RegistrySubKey.Key = "HKEY_CLASSES_ROOT\" + TypeLibEntry.Path
                    RegistrySubKey.GUID = TypeLibEntry.GUID
                    RegistrySubKey.Id = RegSubKeyCol.Count
                    RegistrySubKey.IsSelected = True    'auf true setzen
                    RegSubKeyCol.Add(RegistrySubKey)  'Objekt in Collection schreiben

                Next
                RegB.Close()
                RegB = Nothing
                Exit Sub
            End If
        Catch ex As Exception
            Console.WriteLine("{0}", ex.Message)
            RegSubKeyCol = New RegistrySubKeyCol
        End Try
    End Sub
#Region "Neu"
    Sub searchReferenzes(reg As RegistryKey, selectetItem As TypeLibEntry)
        Dim sguid As String
        sguid = selectetItem.GUID
        Try
            searchGuid(sguid)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Bit64 searches the 32-bit view first, then the native view. undefined searches nothing.
    ''' </summary>
    Sub searchGuid(guid As String)  '-> RegSubKeyCol ist Public in der Klasse
        Dim rk As RegistryKey = Registry.ClassesRoot
        Dim sSubKeys As New List(Of String)
        Select Case checkOsArchitectureConsole()
            Case basEnum.ReturnValueOsArchitecture.Bit32
                sSubKeys.Add("CLSID")
                sSubKeys.Add("Interface")
            Case basEnum.ReturnValueOsArchitecture.Bit64
                sSubKeys.Add("Wow6432Node\CLSID")
                sSubKeys.Add("Wow6432Node\Interface")
                sSubKeys.Add("CLSID")
                sSubKeys.Add("Interface")
            Case basEnum.ReturnValueOsArchitecture.undefined
                Exit Sub
        End Select
        Try
            For Each key As String In sSubKeys
                Using regRoot As RegistryKey = rk.OpenSubKey(key)
                    searchGuid(regRoot, guid, "TypeLib", "")
                End Using
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Same matching as the module version, but results go into the class's RegSubKeyCol and are
    ''' echoed to the console.
    ''' </summary>
    Sub searchGuid(reg As RegistryKey, guid As String, searchNode As String, searchValue As String)
        Dim sb As New System.Text.StringBuilder
        If reg Is Nothing Then
            Return
        End If
        Try
            For Each sTypeLibGUID As String In reg.GetSubKeyNames()
                Dim regObj As RegistryKey = reg.OpenSubKey(String.Format("{0}\{1}", sTypeLibGUID, searchNode))
                Dim regLABEL As RegistryKey
                If regObj Is Nothing Then
                    Continue For
                End If
                If regObj.GetValueNames.Contains(searchValue) Then
                    If String.Compare(regObj.GetValue(searchValue).ToString, guid, True) = 0 Then
                        regLABEL = reg.OpenSubKey(String.Format("{0}", sTypeLibGUID))
                        Dim RegistrySubKey As New RegistrySubKey   'DataObject erstellen
                        RegistrySubKey.Key = Replace(regObj.Name, "\" + searchNode, "", Compare:=CompareMethod.Text)
                        RegistrySubKey.GUID = sTypeLibGUID
                        RegistrySubKey.Id = RegSubKeyCol.Count
                        sb.AppendLine(regObj.Name)
                        If regLABEL IsNot Nothing Then
                            RegistrySubKey.Name = regLABEL.GetValue("", String.Empty).ToString    'aus der GUID den Namen auslesen
                            regLABEL.Close()
                        End If
                        RegistrySubKey.IsSelected = True    'auf true setzen
                        RegSubKeyCol.Add(RegistrySubKey)  'Objekt in Collection schreiben
                        'Ausgabe aller gefundenen RegistrySubKeys
                        Console.WriteLine("{0}", RegistrySubKey.Key.ToString())
                    End If
                End If
                regObj.Close()
            Next
        Catch ex As Exception
            writeLog(ex.Message)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Drops everything up to and including the first backslash. Example:
    ''' "HKEY_CLASSES_ROOT\CLSID\{X}" gives "CLSID\{X}". Without a backslash, IndexOf gives -1 + 1 =
    ''' 0 and the whole string is returned.
    ''' </summary>
    Function sFindSubKeyName(sSubKeyPath As String) As String
        Dim iStartPoint As Integer
        Dim iMaxLength As Integer   'beschreibt die Stringmaxlänge
        iStartPoint = sSubKeyPath.IndexOf("\") + 1
        iMaxLength = sSubKeyPath.Length - iStartPoint   'Länge des Strings
        Return sSubKeyPath.Substring(iStartPoint, iMaxLength)
    End Function

#End Region
#End Region


    ''' <summary>
    ''' Deletes in the order of collection: each library's references, then its TypeLib key.
    ''' </summary>
    Sub callDeleteRefences()
        For Each RegistrySubKey As RegistrySubKey In RegSubKeyCol 'Löscht alle Verweise aus der Registry
            deleteSubKeys(sFindSubKeyName(RegistrySubKey.Key.ToString))
            Console.WriteLine("{0} gelöscht", RegistrySubKey.Key.ToString)
        Next
    End Sub

    ''' <summary>
    ''' Splits the path at the last backslash into parent and child. Both branches yield the same
    ''' parent.
    ''' </summary>
    Sub deleteSubKeys(ByVal subKeyFullPath As String)
        'Beschreibt den Rootpfad
        Dim rPath As String = ""

        'Beschreibt den Key 
        Dim rKey As String = ""


        If subKeyFullPath.Contains("Wow6432Node") = False Then
            'Erster Case
            rPath = subKeyFullPath.Substring(0, subKeyFullPath.LastIndexOf("\"))
        Else
            'Zweiter Case
            rPath = subKeyFullPath.Substring(0, (subKeyFullPath.Length - (subKeyFullPath.Length - subKeyFullPath.LastIndexOf("\"))))
        End If

        ' Example: "Wow6432Node\CLSID\{X}" gives rKey "{X}" and rPath "Wow6432Node\CLSID".
        rKey = subKeyFullPath.Substring(subKeyFullPath.LastIndexOf("\") + 1, subKeyFullPath.Length - (subKeyFullPath.LastIndexOf("\") + 1))

        Dim regClassesroot As RegistryKey = Registry.ClassesRoot    'Immer aus ClassesRoot
        ' Opened writable because deleting a child needs write access on the parent. Nothing is
        ' returned if the parent is missing, and then nothing is deleted.
        Dim OpenedSubKey As RegistryKey = regClassesroot.OpenSubKey(rPath, RegistryKeyPermissionCheck.ReadWriteSubTree)
        Try
            If Not OpenedSubKey Is Nothing Then             'funktioniert bei ? keinen Key zu finden
                ' DeleteSubKeyTree throws ArgumentException for a missing child. It is caught and
                ' ignored, so keys already removed are skipped.
                OpenedSubKey.DeleteSubKeyTree(rKey)         'Löscht Verzeichnis
            End If
        Catch ex As ArgumentException
            'Wird bei ? effektiv geworfen
        Catch SecEx As System.Security.SecurityException
            ' Access errors are printed and only this entry is skipped; the caller continues with
            ' the next one.
            Console.WriteLine("{0}", SecEx.Message)
            Exit Sub
        Catch AccEx As System.UnauthorizedAccessException
            Console.WriteLine("{0}", AccEx.Message)
            Exit Sub
        Finally
            regClassesroot.Close()
            If OpenedSubKey IsNot Nothing Then
                OpenedSubKey.Close()
            End If
            regClassesroot = Nothing
            OpenedSubKey = Nothing
        End Try
    End Sub

End Class
