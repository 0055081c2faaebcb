' The serial number of an article variant as the serial-number extension keeps it: where and when it was
' made (production order, machine, shift), its release state and its marks; Dirty once a value changed.
Namespace belnetor.OfficeLine.Erweiterungen.Seriennummern

    ''' <summary>
    ''' Values live in a dictionary keyed by property name. Reads of a value never set return the
    ''' property's default.
    ''' </summary>
    Public Class SeriennummernItem

        ''' <summary>
        ''' Holds only values that were set at least once, and CopyTo copies exactly these.
        ''' </summary>
        Private ReadOnly _werte As New Dictionary(Of String, Object)

        Public Property Dirty As Boolean

        Protected Function Wert(Of T)(name As String, standard As T) As T
            Dim o As Object = Nothing
            ' A missing key gives standard. A stored value is converted with CType to T.
            Return If(_werte.TryGetValue(name, o), CType(o, T), standard)
        End Function

        Protected Sub SetzeWert(name As String, value As Object)
            Dim alt As Object = Nothing
            ' Setting a value equal to the stored one keeps Dirty as it is. The first set always
            ' stores and marks Dirty, even when equal to the default. Example: a new item given
            ' AuspraegungID 0 becomes Dirty, while setting 0 again changes nothing.
            If _werte.TryGetValue(name, alt) AndAlso Object.Equals(alt, value) Then Return
            _werte(name) = value
            Dirty = True
        End Sub

        Public Property Artikelnummer As String
            Get
                Return Wert("Artikelnummer", "")
            End Get
            Set(value As String)
                SetzeWert("Artikelnummer", value)
            End Set
        End Property

        Public Property AuspraegungID As Integer
            Get
                Return Wert("AuspraegungID", 0)
            End Get
            Set(value As Integer)
                SetzeWert("AuspraegungID", value)
            End Set
        End Property

        Public Property Seriennummer As String
            Get
                Return Wert("Seriennummer", "")
            End Get
            Set(value As String)
                SetzeWert("Seriennummer", value)
            End Set
        End Property

        Public Property Maschinennummer As String
            Get
                Return Wert("Maschinennummer", "")
            End Get
            Set(value As String)
                SetzeWert("Maschinennummer", value)
            End Set
        End Property

        Public Property FaBelID As Integer
            Get
                Return Wert("FaBelID", 0)
            End Get
            Set(value As Integer)
                SetzeWert("FaBelID", value)
            End Set
        End Property

        Public Property SchichtID As Integer
            Get
                Return Wert("SchichtID", 0)
            End Get
            Set(value As Integer)
                SetzeWert("SchichtID", value)
            End Set
        End Property

        ''' <summary>Release state (abaFREIGABE_STATUS: 0 open, 1 released, 2 locked).</summary>
        Public Property FreigabeStatus As Short
            Get
                Return Wert("FreigabeStatus", 0S)
            End Get
            Set(value As Short)
                SetzeWert("FreigabeStatus", value)
            End Set
        End Property

        Public Property Aktiv As Boolean
            Get
                ' Defaults to True, so an item never told otherwise is active.
                Return Wert("Aktiv", True)
            End Get
            Set(value As Boolean)
                SetzeWert("Aktiv", value)
            End Set
        End Property

        Public Property Erstelldatum As Date
            Get
                ' Date.MinValue stands for a date never set; InsertSeriennummer replaces it with
                ' the current time.
                Return Wert("Erstelldatum", Date.MinValue)
            End Get
            Set(value As Date)
                SetzeWert("Erstelldatum", value)
            End Set
        End Property

        ''' <summary>
        ''' Copies the values into the target; with nurGeaenderte only when this item is dirty, with
        ''' dirtyZuruecksetzen both end up clean.
        ''' </summary>
        Public Sub CopyTo(target As SeriennummernItem, nurGeaenderte As Boolean, dirtyZuruecksetzen As Boolean)
            ' With nurGeaenderte on a clean item, nothing is copied and the target's Dirty stays
            ' as it was.
            If nurGeaenderte AndAlso Not Dirty Then Return
            For Each kv In _werte
                ' Merges into the target: keys set only on the target keep their values.
                target._werte(kv.Key) = kv.Value
            Next
            ' The target ends up Dirty unless a reset was asked for, and the reset then clears
            ' this item as well.
            target.Dirty = Not dirtyZuruecksetzen
            If dirtyZuruecksetzen Then Dirty = False
        End Sub

    End Class

End Namespace
