Namespace belnetor.Sage100.Wawi.Zusatzkosten.Entities

    ''' <summary>
    ''' A reference to a document (ReferenzBelPosId 0) or one of its lines that a cost comes from (source)
    ''' or is charged to (target). ReferenzTyp is the document side, "VK" or "EK".
    ''' </summary>
    Public Class ZusatzkostenReferenz
        Implements IKeyedItem

        ''' <summary>
        ''' Compared by Equals but not part of ReferenzKey, so two references that differ only in
        ''' company get the same key.
        ''' </summary>
        Public Property Mandant As Short
        Public Property ReferenzTyp As String = ""
        Public Property ReferenzBelId As Integer
        Public Property ReferenzBelPosId As Integer
        Public Property ReferenzBelegnummer As String = ""
        Public Property ReferenzText As String = ""

        Public ReadOnly Property ReferenzKey As String
            Get
                Return GetReferenzKey(Me)
            End Get
        End Property

        Public ReadOnly Property CollectionKey As String Implements IKeyedItem.CollectionKey
            Get
                Return ReferenzKey
            End Get
        End Property

        Public Shared Function GetReferenzKey(zr As ZusatzkostenReferenz) As String
            ' The Contains overloads and ContainsReferenzQuelle/Ziel build this same text
            ' themselves, so a change to the format must be made there too.
            Return zr.ReferenzTyp & "|" & zr.ReferenzBelId & "|" & zr.ReferenzBelPosId
        End Function

        ''' <summary>Both refer to the same document.</summary>
        Public Shared Function EqualsBelegReferenz(a As ZusatzkostenReferenz, b As ZusatzkostenReferenz) As Boolean
            ' When either side is Nothing, the result is True only if both are Nothing.
            If a Is Nothing OrElse b Is Nothing Then Return a Is b
            ' The type is compared ignoring case, and the line id is not compared, so a document
            ' reference and a line reference of the same document count as equal here.
            Return String.Equals(a.ReferenzTyp, b.ReferenzTyp, StringComparison.OrdinalIgnoreCase) AndAlso a.ReferenzBelId = b.ReferenzBelId
        End Function

        ''' <summary>
        ''' Me is never Nothing, so a Nothing source gives False.
        ''' </summary>
        Public Function EqualsBelegReferenz(source As ZusatzkostenReferenz) As Boolean
            Return EqualsBelegReferenz(Me, source)
        End Function

        ''' <summary>Both refer to the same document and line.</summary>
        Public Shared Function EqualsReferenz(a As ZusatzkostenReferenz, b As ZusatzkostenReferenz) As Boolean
            ' If the document check passed and a is Nothing, then b is Nothing too. The a Is
            ' Nothing test therefore also keeps b from being dereferenced.
            Return EqualsBelegReferenz(a, b) AndAlso (a Is Nothing OrElse a.ReferenzBelPosId = b.ReferenzBelPosId)
        End Function

        Public Function EqualsReferenz(source As ZusatzkostenReferenz) As Boolean
            Return EqualsReferenz(Me, source)
        End Function

        ''' <summary>Same company, document, line, number and text.</summary>
        Public Overloads Shared Function Equals(a As ZusatzkostenReferenz, b As ZusatzkostenReferenz) As Boolean
            If Not EqualsReferenz(a, b) Then Return False
            ' Reaches the field comparison only when both sides are non-null and refer to the same
            ' type, document and line.
            Return a Is Nothing OrElse (a.Mandant = b.Mandant AndAlso a.ReferenzBelegnummer = b.ReferenzBelegnummer AndAlso a.ReferenzText = b.ReferenzText)
        End Function

        Public Overloads Function Equals(source As ZusatzkostenReferenz) As Boolean
            Return Equals(Me, source)
        End Function

        ''' <summary>
        ''' Copies all six fields into an existing object; dest must not be Nothing.
        ''' </summary>
        Public Sub CopyTo(dest As ZusatzkostenReferenz)
            dest.Mandant = Mandant
            dest.ReferenzTyp = ReferenzTyp
            dest.ReferenzBelId = ReferenzBelId
            dest.ReferenzBelPosId = ReferenzBelPosId
            dest.ReferenzBelegnummer = ReferenzBelegnummer
            dest.ReferenzText = ReferenzText
        End Sub

        Public Function Clone() As ZusatzkostenReferenz
            ' A new independent object, so later changes to the copy do not reach this reference.
            Dim copy As New ZusatzkostenReferenz
            CopyTo(copy)
            Return copy
        End Function

    End Class

    Public Class ZusatzkostenReferenzCollection
        Inherits KeyedItemCollection(Of ZusatzkostenReferenz)

        ''' <summary>
        ''' Builds the same key as GetReferenzKey. Unlike EqualsReferenz, this key comparison does
        ''' not ignore the case of the type.
        ''' </summary>
        Public Overloads Function Contains(typ As String, belId As Integer, belPosId As Integer) As Boolean
            Return Contains(typ & "|" & belId & "|" & belPosId)
        End Function

        ''' <summary>
        ''' Each reference is cloned, so the copy shares no objects with this collection.
        ''' </summary>
        Public Function Clone() As ZusatzkostenReferenzCollection
            Dim copy As New ZusatzkostenReferenzCollection
            For Each r In Me
                copy.Add(r.Clone())
            Next
            Return copy
        End Function

    End Class

    ''' <summary>
    ''' A referenced document in the reference entry with the cost amounts charged between it and the
    ''' document being entered.
    ''' </summary>
    Public Class ZusatzkostenReferenzErfassungItem
        Inherits ZusatzkostenReferenz

        ''' <summary>
        ''' The cost amounts charged between this referenced document and the document being
        ''' entered; CopyTo without deep shares this instance.
        ''' </summary>
        Public Property Zusatzkosten As New ZusatzkostenReferenzErfassungZkCollection

        Public Function GetZusatzkostenByZielReferenz(ziel As ZusatzkostenReferenz) As ZusatzkostenReferenzErfassungZkCollection
            ' Matches on the target's type, ignoring case, plus its document and line id. Amounts
            ' whose target is Nothing match only a Nothing ziel.
            Return Filter(Function(z) ZusatzkostenReferenz.EqualsReferenz(z.ZusatzkostenReferenzZiel, ziel))
        End Function

        Public Function GetZusatzkostenByQuellUndZielReferenz(quelle As ZusatzkostenReferenz, ziel As ZusatzkostenReferenz) As ZusatzkostenReferenzErfassungZkCollection
            Return Filter(Function(z) ZusatzkostenReferenz.EqualsReferenz(z.ZusatzkostenReferenzQuelle, quelle) AndAlso ZusatzkostenReferenz.EqualsReferenz(z.ZusatzkostenReferenzZiel, ziel))
        End Function

        ''' <summary>
        ''' Narrows the target match further to one cost type, compared with = on the code.
        ''' </summary>
        Public Function GetZusatzkostenByZielReferenz2(ziel As ZusatzkostenReferenz, kostenart As String) As ZusatzkostenReferenzErfassungZkCollection
            Return Filter(Function(z) ZusatzkostenReferenz.EqualsReferenz(z.ZusatzkostenReferenzZiel, ziel) AndAlso z.Kostenart = kostenart)
        End Function

        ''' <summary>
        ''' Returns a new collection, but the matching items are passed to Add without Clone.
        ''' Changes made to an item through the result therefore also show in Zusatzkosten.
        ''' </summary>
        Friend Function Filter(bedingung As Func(Of ZusatzkostenReferenzErfassungZkItem, Boolean)) As ZusatzkostenReferenzErfassungZkCollection
            Dim result As New ZusatzkostenReferenzErfassungZkCollection
            For Each z In Zusatzkosten.Where(bedingung)
                result.Add(z)
            Next
            Return result
        End Function

        ''' <summary>Copies the reference; deep also copies the cost amounts, else the copy shares them.</summary>
        Public Overloads Sub CopyTo(dest As ZusatzkostenReferenzErfassungItem, deep As Boolean)
            ' Copies the six reference fields first; the cost amounts are handled below.
            MyBase.CopyTo(dest)
            If Not deep Then
                ' The copy then shares the same collection instance, so adding or removing amounts
                ' on either object changes both.
                dest.Zusatzkosten = Zusatzkosten
                Return
            End If
            dest.Zusatzkosten = New ZusatzkostenReferenzErfassungZkCollection
            For Each z In Zusatzkosten
                dest.Zusatzkosten.Add(z.Clone())
            Next
        End Sub

        ''' <summary>
        ''' Shadows hides the base Clone rather than overriding it. A call through a
        ''' ZusatzkostenReferenz-typed variable therefore returns a plain reference without amounts;
        ''' ReadZusatzkostenReferenzen relies on this.
        ''' </summary>
        Public Shadows Function Clone() As ZusatzkostenReferenzErfassungItem
            Dim copy As New ZusatzkostenReferenzErfassungItem
            CopyTo(copy, True)
            Return copy
        End Function

    End Class

    Public Class ZusatzkostenReferenzErfassungCollection
        Inherits KeyedItemCollection(Of ZusatzkostenReferenzErfassungItem)

        ''' <summary>
        ''' Uses the same key format as ZusatzkostenReferenz.GetReferenzKey.
        ''' </summary>
        Public Overloads Function Contains(typ As String, belId As Integer, belPosId As Integer) As Boolean
            Return Contains(typ & "|" & belId & "|" & belPosId)
        End Function

        Public Function Clone() As ZusatzkostenReferenzErfassungCollection
            Dim copy As New ZusatzkostenReferenzErfassungCollection
            For Each r In Me
                ' r is typed as ZusatzkostenReferenzErfassungItem, so the shadowing Clone runs and
                ' each item's amounts are deep-copied too.
                copy.Add(r.Clone())
            Next
            Return copy
        End Function

    End Class

    ''' <summary>One cost amount charged from a source to a target document (or line).</summary>
    Public Class ZusatzkostenReferenzErfassungZkItem
        Implements IKeyedItem

        Public Property Dirty As Boolean
        Public Property ZkUuid As String = ""
        Public Property ZkId As Integer
        Public Property ZkSplitId As Integer
        Public Property Kostenart As String = ""
        Public Property Bezeichnung As String = ""
        Public Property GesamtBetragBeleg As Decimal?
        Public Property Betrag As Decimal
        Public Property Prozentsatz As Decimal
        Public Property GesamtBetrag As Decimal
        ''' <summary>
        ''' ReadZusatzkostenReferenzErfassung fills this and GesamtBetrag from the same stored
        ''' total.
        ''' </summary>
        Public Property GesamtBetragLoad As Decimal
        Public Property IstGesamtBetragManuell As Boolean
        Public Property IstManuell As Boolean
        Public Property IstBetragManuell As Boolean
        Public Property IstGesamtpreisAenderbar As Boolean
        Public Property ZusatzkostenReferenzQuelle As ZusatzkostenReferenz
        Public Property ZusatzkostenReferenzZiel As ZusatzkostenReferenz

        Public ReadOnly Property CollectionKey As String Implements IKeyedItem.CollectionKey
            Get
                ' Key of the cost's Uuid and split id. ReadZusatzkostenReferenzErfassung does not
                ' set ZkSplitId, so it stays 0 there and the key is "<uuid>|0".
                Return ZkUuid & "|" & ZkSplitId
            End Get
        End Property

        Public Sub CopyTo(dest As ZusatzkostenReferenzErfassungZkItem, deep As Boolean)
            ' The references are taken before the loop because the loop copies them as shared
            ' instances. They are replaced after the loop, with clones when deep is set.
            Dim refQuelle = If(deep AndAlso ZusatzkostenReferenzQuelle IsNot Nothing, ZusatzkostenReferenzQuelle.Clone(), ZusatzkostenReferenzQuelle)
            Dim refZiel = If(deep AndAlso ZusatzkostenReferenzZiel IsNot Nothing, ZusatzkostenReferenzZiel.Clone(), ZusatzkostenReferenzZiel)
            ' Reflection copies every public writable property of this type, so a newly added
            ' property is copied without any change here. The read-only CollectionKey is skipped.
            For Each p In GetType(ZusatzkostenReferenzErfassungZkItem).GetProperties().Where(Function(x) x.CanWrite)
                p.SetValue(dest, p.GetValue(Me))
            Next
            dest.ZusatzkostenReferenzQuelle = refQuelle
            dest.ZusatzkostenReferenzZiel = refZiel
        End Sub

        Public Function Clone() As ZusatzkostenReferenzErfassungZkItem
            Dim copy As New ZusatzkostenReferenzErfassungZkItem
            CopyTo(copy, True)
            Return copy
        End Function

    End Class

    Public Class ZusatzkostenReferenzErfassungZkCollection
        Inherits KeyedItemCollection(Of ZusatzkostenReferenzErfassungZkItem)

        Public Function ContainsReferenzQuelle(typ As String, belId As Integer, belPosId As Integer) As Boolean
            ' Amounts with no source reference are skipped. The rest are matched by exact key
            ' text, including the line id.
            Return Me.Any(Function(z) z.ZusatzkostenReferenzQuelle IsNot Nothing AndAlso z.ZusatzkostenReferenzQuelle.ReferenzKey = typ & "|" & belId & "|" & belPosId)
        End Function

        Public Function ContainsReferenzZiel(typ As String, belId As Integer, belPosId As Integer) As Boolean
            ' Same match as ContainsReferenzQuelle, but on the target reference.
            Return Me.Any(Function(z) z.ZusatzkostenReferenzZiel IsNot Nothing AndAlso z.ZusatzkostenReferenzZiel.ReferenzKey = typ & "|" & belId & "|" & belPosId)
        End Function

    End Class

End Namespace
