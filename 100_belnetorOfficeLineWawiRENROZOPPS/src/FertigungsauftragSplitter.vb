' Splits a production order into several: the new orders take their quantity (and the proportional
' material) from the original, which keeps the rest.
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Pps.Fertigungsauftrag
Imports Sagede.OfficeLine.Shared

Public Class FertigungsauftragSplitter

    ''' <summary>Split modes (abaIRueckBasic90.FertigungsauftragSplitModus).</summary>
    Public Enum SplitModus
        ''' <summary>Factor is the number of orders of equal size.</summary>
        Anzahl = 0
        ''' <summary>Factor is the quantity of each new order.</summary>
        Menge = 1
    End Enum

    Private ReadOnly _mandant As Mandant
    Private ReadOnly _fa As Beleg
    Private ReadOnly _neueMengen As New List(Of Decimal)

    Public Sub New()
    End Sub

    Public Sub New(man As Mandant, faBelId As Integer, mitUnterbaugruppen As Boolean)
        _mandant = man
        Me.MitUnterbaugruppen = mitUnterbaugruppen
        _fa = New Beleg(man)
        If Not _fa.Load(faBelId) Then
            Errors.AppendError(1, "Fertigungsauftrag " & faBelId & " nicht vorhanden")
            _fa = Nothing
        ElseIf _fa.Status <> 0 Then
            Errors.AppendError(2, "Fertigungsauftrag " & faBelId & " ist bereits beendet")
        End If
        If _fa IsNot Nothing Then FaBelege.Add(New braraLia(_fa))
    End Sub

    Public ReadOnly Property Errors As New ApplicationStateInfo
    Public Property Einlasten As Boolean
    Public Property MitUnterbaugruppen As Boolean
    ''' <summary>The original order first, then the new ones (after Execute).</summary>
    Public ReadOnly Property FaBelege As New FertigungsauftragCol
    Public ReadOnly Property Dezimalstellen As Short = 0

    ''' <summary>The quantity that can still be split off (not yet reported).</summary>
    Private ReadOnly Property OffeneMenge As Decimal
        Get
            Return _fa.Menge - _fa.Istmenge
        End Get
    End Property

    ''' <summary>Plans the new orders by the mode; earlier plans are dropped.</summary>
    Public Sub SplitPrepare(factor As Decimal, teilerModus As Integer)
        _neueMengen.Clear()
        If _fa Is Nothing OrElse factor <= 0 Then Return
        If teilerModus = SplitModus.Anzahl Then
            Dim teil = Math.Round(OffeneMenge / factor, Dezimalstellen, MidpointRounding.AwayFromZero)
            For i = 2 To CInt(Math.Floor(factor))
                _neueMengen.Add(teil)
            Next
        Else
            Dim rest = OffeneMenge
            While rest > factor
                _neueMengen.Add(factor)
                rest -= factor
            End While
        End If
    End Sub

    Public Sub AddNewFa(fertigungsmenge As Decimal)
        _neueMengen.Add(fertigungsmenge)
    End Sub

    ''' <summary>Saves the new orders and the reduced original; refused when nothing would stay with the original.</summary>
    Public Sub Execute()
        If _fa Is Nothing OrElse _neueMengen.Count = 0 Then Return
        Dim summe = _neueMengen.Sum()
        If summe >= OffeneMenge OrElse _neueMengen.Any(Function(m) m <= 0) Then
            Errors.AppendError(3, "Die Teilmengen (" & summe & ") müssen kleiner als die offene Menge (" & OffeneMenge & ") sein")
            Return
        End If
        Dim mengeAlt = _fa.Menge
        For Each menge In _neueMengen
            Dim neu As New Beleg(_mandant) With {.Artikelnummer = _fa.Artikelnummer, .AuspraegungID = _fa.AuspraegungID, .Menge = menge, .Lagerkennung = _fa.Lagerkennung, .Arbeitsplatz = _fa.Arbeitsplatz, .Sollstarttermin = _fa.Sollstarttermin}
            For Each p In _fa.Positionen
                neu.Positionen.Add(New BelegPosition(neu) With {.Position = p.Position, .Artikelnummer = p.Artikelnummer, .AuspraegungID = p.AuspraegungID, .PlatzID = p.PlatzID, .Menge = p.Menge * menge / mengeAlt})
            Next
            neu.Save()
            FaBelege.Add(New braraLia(neu))
        Next
        _fa.Menge = mengeAlt - summe
        For Each p In _fa.Positionen
            p.Menge = p.Menge * _fa.Menge / mengeAlt
        Next
        _fa.Save()
        _neueMengen.Clear()
    End Sub

End Class

''' <summary>A production order as a member of a split result.</summary>
Public Class braraLia
    Public Sub New()
    End Sub
    Public Sub New(fa As Beleg)
        FaBeleg = fa
    End Sub
    Public Property FaBeleg As Beleg
    Public ReadOnly Property FaBelID As Integer
        Get
            Return FaBeleg.BelegHandle
        End Get
    End Property
    Public ReadOnly Property Artikelnummer As String
        Get
            Return FaBeleg.Artikelnummer
        End Get
    End Property
    Public ReadOnly Property Menge As Decimal
        Get
            Return FaBeleg.Menge
        End Get
    End Property
End Class

Public Class FertigungsauftragCol
    Inherits List(Of braraLia)
End Class
