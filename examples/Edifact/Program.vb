''' <summary>
''' The host's part for the remittance-advice library (zalbeDex): the converter creates records
''' and their list by ProgId, fills them, hands them over as a list and reads them back.
''' </summary>
Module Program

    Private Function CreateObject(progId As String) As Object
        Return Sagede.OfficeLine.Interop.ComObjectFactory.CreateObject(progId)
    End Function

    Sub Main()
        Dim list As zalbeDex.EDI_ZA200Col = CreateObject("zalbeDex.EDI_ZA200Col")
        For i = 1 To 3
            Dim doc As zalbeDex.EDI_ZA200 = CreateObject("zalbeDex.EDI_ZA200")
            doc.ZA_Belegezaehler = CShort(i)
            doc.ZA_DOKTYP = "380"
            doc.ZA_DOKNR = "RE-2026-" & i
            doc.ZA_BETRAG1 = 100 * i
            doc.ZA_DOKDATUM1 = "2026121" & i
            list.Add(doc)
        Next
        list.Remove(1)

        Console.WriteLine("Zahlungsavis: {0} Belege", list.Count())
        For Each doc As zalbeDex.EDI_ZA200 In CType(list, IEnumerable)
            Console.WriteLine("  {0} {1} {2} {3:0.00}", doc.ZA_Belegezaehler, doc.ZA_DOKTYP, doc.ZA_DOKNR, doc.ZA_BETRAG1)
        Next

        Dim first = list.Item(0)
        first.Clear()
        Console.WriteLine("nach Clear: Beleg '{0}', Betrag {1}", first.ZA_DOKNR, first.ZA_BETRAG1)
        Console.WriteLine("Benutzerfelder: {0}", CType(first, OLSysIInterop90._Stammdaten).UserProperties.Count)
    End Sub

End Module
