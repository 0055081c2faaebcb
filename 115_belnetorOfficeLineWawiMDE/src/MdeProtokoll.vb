' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeProtokoll, the protocol of one run, saved to abaMdeProtokoll
' under one JobID.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeProtokoll
        Inherits List(Of MdeProtokollItem)

        ''' <summary>
        ''' Collects the protocol items of one run and saves them under a shared JobID. AddItem
        ''' creates each item, copies the list's Mandant and protocol type into it and links it back
        ''' through Parent. Save then writes only the items that still have no ID. The first item
        ''' saved draws a JobID and writes it back to this list, so later items of the same list
        ''' reuse it. Remove deletes every item with the given key.
        ''' </summary>
        Public Overloads Sub Remove(key As String)
            RemoveAll(Function(i) i.Key = key)
        End Sub

        Default Public Overloads ReadOnly Property Item(key As String) As MdeProtokollItem
            Get
                ' Find returns the first item with this key, or Nothing when none matches.
                Return Find(Function(i) i.Key = key)
            End Get
        End Property

        Public Property JobID As Integer
        Public Property lProtokollTyp As MdeEnum.MDE_PROTOKOLL_TYPEN
        Public Property Mandant As Sagede.OfficeLine.Engine.Mandant
        Public Function AddItem(mdeMachineID As String, mdeSessionID As Integer, longMdeBelegID As Object, mdeBelegArt As String, mdeBelegKennzeichen As String, wkz As String, betrag1 As Decimal, betrag2 As Decimal, anzahl1 As Integer, anzahl2 As Integer, empfaenger As String, matchcode As String, belegjahr As Short, belegdatum As Date, belegID As Integer, belegnummer As String, belegkennzeichen As String, belegart As String, fehlerText As String, Optional key As String = Nothing) As Object
            ' Without a key the item gets its position as text: with three items already in the
            ' list, the new key is "4".
            Dim eintrag As New MdeProtokollItem With {.Parent = Me, .Mandant = Mandant, .lProtokollTyp = lProtokollTyp, .MdeMachineID = mdeMachineID,
                .MdeSessionId = mdeSessionID, .MdeBelegID = longMdeBelegID, .MdeBelegArt = mdeBelegArt, .MdeBelegKennzeichen = mdeBelegKennzeichen,
                .Wkz = wkz, .Betrag1 = betrag1, .Betrag2 = betrag2, .Anzahl1 = anzahl1, .Anzahl2 = anzahl2, .Empfaenger = empfaenger,
                .Matchcode = matchcode, .Belegjahr = belegjahr, .Belegdatum = belegdatum, .BelegID = belegID, .Belegnummer = belegnummer,
                .Belegkennzeichen = belegkennzeichen, .Belegart = belegart, .FehlerText = fehlerText, .Key = If(String.IsNullOrEmpty(key), CStr(Count + 1), key)}
            Add(eintrag)
            Return eintrag
        End Function
        ''' <summary>
        ''' Only sets the Mandant, which AddItem copies into new items and Save fills into items
        ''' lacking one.
        ''' </summary>
        Public Function Initialize(man As Sagede.OfficeLine.Engine.Mandant) As Boolean
            Mandant = man
            Return True
        End Function
        ''' <summary>Writes the items not saved yet; the first save of a run takes the next free JobID.</summary>
        Public Function Save() As Boolean
            For Each eintrag In Me
                ' A nonzero ID means the item was written before, so repeated calls to Save add
                ' only new rows; a False from an item ends the loop with False.
                If eintrag.ID <> 0 Then Continue For
                If eintrag.Mandant Is Nothing Then eintrag.Mandant = Mandant
                If Not eintrag.Save() Then Return False
            Next
            Return True
        End Function

    End Class

End Namespace
