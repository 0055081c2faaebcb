' Quantity conversion of an article for the rough plan: base, sales, packing and stock units (host unit
' factors), weight (kg, t) and pallets; the plan shows quantities in the company's planning unit.
Imports Sagede.OfficeLine.Engine

Namespace belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Helper

    ''' <summary>
    ''' Every conversion goes through the base unit: a quantity is multiplied by its kind's factor
    ''' and then divided by the target kind's factor; e.g. with stock unit Krt = 12 base units and
    ''' planning kind VERPACKUNG with Pack = 48, 2 Pack give 96 base units, which are 8 Krt.
    ''' </summary>
    Public Class MengenUmrechnung

        ''' <summary>GrobplanMengenart: 0 base, 1 sales, 2 packing, 3 stock, 11 kg, 12 t.</summary>
        Public Const BASIS As Integer = 0, HANDEL As Integer = 1, VERPACKUNG As Integer = 2, LAGER As Integer = 3, KILOGRAMM As Integer = 11, TONNEN As Integer = 12

        ''' <summary>
        ''' Base units per named unit. Names match regardless of case, and a name read twice keeps
        ''' the last factor.
        ''' </summary>
        Private ReadOnly _faktoren As New Dictionary(Of String, Decimal)(StringComparer.OrdinalIgnoreCase)

        Public Sub New()
        End Sub

        Public Sub New(man As Mandant, artikelnummer As String, auspraegungId As Integer, grobplanMengenart As Integer)
            Me.Artikelnummer = artikelnummer
            Me.AuspraegungId = auspraegungId
            Me.GrobplanMengenart = grobplanMengenart
            ' Without an article row all unit names stay empty and Gewicht stays 0, so every unit
            ' factor falls back to 1 and the weight kinds to 0.
            Using r = SqlGrobplan.Command(man, "SELECT * FROM KHKArtikel WHERE Mandant = @Mandant AND Artikelnummer = @Art", "Art", artikelnummer).ExecuteReader()
                If r.Read() Then
                    Lagermengeneinheit = r.GetString("Lagermengeneinheit")
                    Basismengeneinheit = r.GetString("Basismengeneinheit")
                    Verkaufsmengeneinheit = r.GetString("Verkaufsmengeneinheit")
                    Verpackungsmengeneinheit = r.GetString("Verpackungsmengeneinheit")
                    Gewicht = r.GetDecimal("Gewicht")
                End If
            End Using
            ' An article without a base unit uses its stock unit as base, so the stock unit's
            ' factor then counts as 1.
            If Basismengeneinheit = "" Then Basismengeneinheit = Lagermengeneinheit
            Using r = SqlGrobplan.Command(man, "SELECT Mengeneinheit, Umrechnungsfaktor FROM KHKArtikelMengeneinheiten WHERE Mandant = @Mandant AND Artikelnummer = @Art", "Art", artikelnummer).ExecuteReader()
                While r.Read()
                    _faktoren(r.GetString("Mengeneinheit")) = r.GetDecimal("Umrechnungsfaktor")
                End While
            End Using
            Dim o = SqlGrobplan.Command(man, "SELECT MengeProPalette FROM abaGrobplanArtikel WHERE Mandant = @Mandant AND Artikelnummer = @Art AND AuspraegungID = @Ausp", "Art", artikelnummer, "Ausp", auspraegungId).ExecuteScalar()
            ' No row or a NULL value leaves MengeProPalette at 0, which the pallet conversions
            ' read as not on pallets.
            If o IsNot Nothing AndAlso Not IsDBNull(o) Then MengeProPalette = CDec(o)
        End Sub

        Public ReadOnly Property Artikelnummer As String = ""
        Public ReadOnly Property AuspraegungId As Integer
        Public ReadOnly Property Basismengeneinheit As String = ""
        Public ReadOnly Property Lagermengeneinheit As String = ""
        Public ReadOnly Property Verkaufsmengeneinheit As String = ""
        Public ReadOnly Property Verpackungsmengeneinheit As String = ""
        Public ReadOnly Property GrobplanMengenart As Integer = LAGER
        ''' <summary>Net weight (kg) of one base unit.</summary>
        Public ReadOnly Property Gewicht As Decimal
        ''' <summary>Stock units on one pallet (0: not on pallets).</summary>
        Public ReadOnly Property MengeProPalette As Decimal

        ''' <summary>Base units in one unit of the name (the base unit and unknown units count 1).</summary>
        Private Function Faktor(mengeneinheit As String) As Decimal
            Dim f As Decimal
            ' Empty names, the base unit itself, names without a factor row and factors of 0 all
            ' give 1, so a unit factor is never 0.
            If mengeneinheit <> "" AndAlso Not String.Equals(mengeneinheit, Basismengeneinheit, StringComparison.OrdinalIgnoreCase) AndAlso _faktoren.TryGetValue(mengeneinheit, f) AndAlso f <> 0 Then Return f
            Return 1D
        End Function

        ''' <summary>Base units in one unit of the quantity kind; for weights, base units per kg or t (0 without a weight).</summary>
        Private Function FaktorMengenart(mengenart As Integer) As Decimal
            Select Case mengenart
                Case HANDEL : Return Faktor(Verkaufsmengeneinheit)
                Case VERPACKUNG : Return Faktor(Verpackungsmengeneinheit)
                Case LAGER : Return Faktor(Lagermengeneinheit)
                ' Gewicht is kg per base unit, so 1 kg holds 1/Gewicht base units: at 0.25 kg that
                ' is 4 per kg and 4000 per t; without a weight the factor is 0.
                Case KILOGRAMM : Return If(Gewicht = 0, 0D, 1D / Gewicht)
                Case TONNEN : Return If(Gewicht = 0, 0D, 1000D / Gewicht)
                ' BASIS and any value outside the constants count as one base unit.
                Case Else : Return 1D
            End Select
        End Function

        Public ReadOnly Property GrobplanMengeneinheit As String
            Get
                Select Case GrobplanMengenart
                    Case HANDEL : Return Verkaufsmengeneinheit
                    Case VERPACKUNG : Return Verpackungsmengeneinheit
                    Case LAGER : Return Lagermengeneinheit
                    Case KILOGRAMM : Return "kg"
                    Case TONNEN : Return "t"
                    ' Any kind outside the named constants shows the base unit, in line with
                    ' FaktorMengenart counting it with factor 1.
                    Case Else : Return Basismengeneinheit
                End Select
            End Get
        End Property

        ''' <summary>Base units in one planning unit.</summary>
        Public ReadOnly Property UmrechnungsfaktorGrobplan As Decimal
            Get
                Return FaktorMengenart(GrobplanMengenart)
            End Get
        End Property

        ''' <summary>Planning units in one stock unit.</summary>
        Public ReadOnly Property UmrechnungsfaktorLmeGrobplan As Decimal
            Get
                ' Converts one stock unit; with Krt = 12 and Pack = 48 as the planning unit this
                ' gives 0.25.
                Return LagermengeToGrobplanMenge(1D)
            End Get
        End Property

        ''' <summary>Weight (kg) of one stock unit.</summary>
        Public ReadOnly Property GewichtLagermenge As Decimal
            Get
                ' Uses only the stock unit's factor: Gewicht 0.25 kg and Krt = 12 give 3 kg.
                Return Gewicht * Faktor(Lagermengeneinheit)
            End Get
        End Property

        Public Function GetMengeBasis(menge As Decimal, mengenart As Integer) As Decimal
            ' Gives 0 for a weight kind when the article has no weight.
            Return menge * FaktorMengenart(mengenart)
        End Function

        Public Function GetMenge(mengeBasis As Decimal, mengenart As Integer) As Decimal
            Dim f = FaktorMengenart(mengenart)
            ' A zero factor, from a weight kind without a weight, gives 0 instead of a Decimal
            ' division by zero, which would throw.
            Return If(f = 0, 0D, mengeBasis / f)
        End Function

        Public Function BasismengeToGrobplanMenge(menge As Decimal) As Decimal
            Return GetMenge(menge, GrobplanMengenart)
        End Function

        Public Function LagermengeToGrobplanMenge(menge As Decimal) As Decimal
            Return BasismengeToGrobplanMenge(GetMengeBasis(menge, LAGER))
        End Function

        Public Function GrobplanmengeToLagerMenge(menge As Decimal) As Decimal
            ' The planning quantity times the planning factor gives base units, and those divided
            ' by the stock factor give stock units.
            Return GetMenge(GetMengeBasis(menge, GrobplanMengenart), LAGER)
        End Function

        Public Function LagermengeToGrobplanAnzahlPaletten(menge As Decimal) As Decimal
            ' The argument is in stock units: 80 at 40 per pallet give 2 pallets, and 0 per pallet
            ' gives 0.
            Return If(MengeProPalette = 0, 0D, menge / MengeProPalette)
        End Function

        Public Function GrobplanAnzahlPalettenToLagermenge(anzahlPal As Decimal) As Decimal
            Return anzahlPal * MengeProPalette
        End Function

    End Class

End Namespace

Namespace belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan

    ''' <summary>
    ''' Builds the parameterized commands of the quantity conversion.
    ''' </summary>
    Friend Module SqlGrobplan

        Friend Function Command(man As Sagede.OfficeLine.Engine.Mandant, text As String, ParamArray values() As Object) As Sagede.OfficeLine.Data.IGenericCommand
            Dim cmd = man.MainDevice.GenericConnection.CreateSqlStringCommand(text)
            ' Every command carries the company Id as the parameter Mandant, and all the
            ' statements here filter on it.
            cmd.AppendInParameter("Mandant", GetType(Short), man.Id)
            For i = 0 To values.Length - 1 Step 2
                ' The remaining arguments are name/value pairs such as "Art", artikelnummer. The
                ' type follows the value's runtime type, and a Nothing value is typed as String.
                ' An odd count throws IndexOutOfRangeException at values(i + 1).
                cmd.AppendInParameter(CStr(values(i)), If(values(i + 1) Is Nothing, GetType(String), values(i + 1).GetType()), values(i + 1))
            Next
            Return cmd
        End Function

    End Module

End Namespace
