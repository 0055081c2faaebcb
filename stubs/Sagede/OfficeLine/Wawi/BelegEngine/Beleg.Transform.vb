' Stand-in for the ERP host SDK's document engine (Sagede.OfficeLine.Wawi.BelegEngine.Beleg and
' BelegPosition), the members a document made from another one uses: transformation, address,
' delivery date, texts, terms, user fields, amounts, checks and the transfer to accounting. The
' values are held; Save writes the head and lines to KHKVKBelege/KHKEKBelege (Beleg.vb).
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Wawi.LagerEngine
Imports Sagede.OfficeLine.Wawi.Tools

Namespace Sagede.OfficeLine.Wawi.BelegEngine

    Partial Public Class Beleg

        Public Sub New(mandant As Mandant, erfassungsart As Erfassungsart)
            Me.New(mandant, If(erfassungsart >= Tools.Erfassungsart.Einkauf, OLAbfITool90.AbfErfassungsart.olEinkauf, OLAbfITool90.AbfErfassungsart.olVerkauf))
        End Sub

        Public Property VorgangsHandle As Integer
        Public Property HandleReferenzbeleg As Integer
        Public Property A0Matchcode As String = ""
        Public Property A0AdressNummer As Integer
        Public Property A1AdressNummer As Integer
        Public Property Liefertermin As Date
        Public Property Lieferwoche As Integer
        Public Property HatDrucksperre As Boolean
        Public Property Nettobetrag As Decimal
        Public Property Bruttobetrag As Decimal
        Public Property Wkz As String = "EUR"
        Public Property Kopftext As String = ""
        Public Property KopftextHtml As String = ""
        Public Property KopftextRtf As String = ""
        Public Property Fusstext As String = ""
        Public Property FusstextHtml As String = ""
        Public Property FusstextRtf As String = ""
        Public Property Formularvariante As String = ""
        Public Property Besteuerung As Short
        Public Property EULand As String = ""
        Public Property ReweUebergabedatum As Date
        Public ReadOnly Property UserProperties As New UserDefinedFieldCollection
        Public ReadOnly Property ZKDs As New List(Of BelegZahlungskondition)
        Public ReadOnly Property Zuschlaege As New List(Of BelegZuschlag)
        Public ReadOnly Property Staffelrabatte As New List(Of BelegStaffelrabatt)

        ''' <summary>The recipient's account.</summary>
        Public Property A0Konto As String
            Get
                Return A0Empfaenger
            End Get
            Set(value As String)
                A0Empfaenger = value
            End Set
        End Property

        Public Property UserProperty(name As String) As Object
            Get
                Return UserProperties(name).Value
            End Get
            Set(value As Object)
                UserProperties(name).Value = value
            End Set
        End Property

        Public ReadOnly Property Belegart As Belegart
            Get
                Return New Belegart(Kennzeichen)
            End Get
        End Property

        ''' <summary>Fiscal period: year * 1000 + month of the document date.</summary>
        Public ReadOnly Property Periode As Integer
            Get
                Return Belegjahr * 1000 + Belegdatum.Month
            End Get
        End Property

        ''' <summary>
        ''' Makes this a new document of kind zielKennzeichen from the saved document quellBelID: the
        ''' head (recipient, texts, delivery date) is taken over; lines are left to the caller.
        ''' </summary>
        Public Function Transform(quellBelID As Integer, zielKennzeichen As String, belegdatum As Date, belegjahr As Short,
                                  quelleNichtStornieren As Boolean, mitReferenz As Boolean) As Boolean
            Dim quelle As New Beleg(Mandant, Erfassungsart)
            If Not quelle.Load(quellBelID) Then
                Errors.AppendError(25020, "Beleg " & quellBelID & " nicht gefunden")
                Return False
            End If
            Handle = 0
            Belegnummer = 0
            Kennzeichen = zielKennzeichen
            Me.Belegdatum = belegdatum
            Me.Belegjahr = belegjahr
            A0Empfaenger = quelle.A0Empfaenger
            Liefertermin = belegdatum
            If mitReferenz Then HandleReferenzbeleg = quellBelID
            Return True
        End Function

        Public Sub SetAdresse(adressNummer As Integer)
            A0AdressNummer = adressNummer
            A1AdressNummer = adressNummer
        End Sub

        Public Sub SetLieferadresse(adressNummer As Integer)
            A1AdressNummer = adressNummer
        End Sub

        ''' <summary>Sums the lines: net = gross = quantity x unit price (the stand-in keeps no tax rates).</summary>
        Public Sub Calculate(mitPositionen As Boolean)
            If mitPositionen Then Positionen.ForEach(Sub(p) p.Calculate())
            Nettobetrag = Positionen.Sum(Function(p) p.Gesamtpreis)
            Bruttobetrag = Nettobetrag
        End Sub

        Public Function Validate() As Boolean
            If String.IsNullOrEmpty(A0Konto) Then Errors.AppendError(25020, "Kein Empfänger angegeben")
            Return Errors.Count = 0
        End Function

        Public Function Save(withTransaction As Boolean) As Boolean
            Return Save()
        End Function

        ''' <summary>Marks the saved document as handed to accounting on the date.</summary>
        Public Sub ReweUebergabe(datum As Date)
            ReweUebergabedatum = datum
        End Sub

        Public Sub RefreshSepaMandat(neu As Boolean, meldung As Boolean)
        End Sub

        Public Sub RefreshMehrwertsteuer(meldung As Boolean)
        End Sub

        Public Sub RefreshSteuercode(besteuerung As Short, euLand As String)
            Me.Besteuerung = besteuerung
            Me.EULand = euLand
        End Sub

        ''' <summary>The stand-in has no standard texts: the texts stay as they are.</summary>
        Public Sub ReadStandardTexte(ueberschreiben As Boolean)
        End Sub

        ''' <summary>The stand-in has no mandatory surcharges.</summary>
        Public Sub ReadObligatorischeZuschlaege()
        End Sub

        ''' <summary>The stand-in has no mandatory tiered discounts.</summary>
        Public Sub ReadObligatorischeStaffelrabatte()
        End Sub

    End Class

    Partial Public Class BelegPosition

        Public Property Positionstyp As Positionstyp
        Public Property Langtext As String = ""
        Public Property Liefertermin As Date
        Public Property Lieferwoche As Integer
        Public Property Einzelpreis As Decimal
        Public Property Gesamtpreis As Decimal
        Public Property Stuecklistentyp As Stuecklistentyp
        Public Property Stueckliste As New List(Of BelegStueckliste)
        Public Property Lagerplatz As LagerPositionCollection
        Public Property VorgangspositionsHandle As Integer
        Public Property VKProjektEKPreisPositionsHandle As Integer
        Public ReadOnly Property UserProperties As New UserDefinedFieldCollection
        Public ReadOnly Property VorgangspositionsReferenzen As New List(Of BelegVorgangspositionsReferenz)

        Public Property AuspraegungsHandle As Integer
            Get
                Return AuspraegungId
            End Get
            Set(value As Integer)
                AuspraegungId = value
            End Set
        End Property

        Public ReadOnly Property BelegHandle As Integer
            Get
                Return Parent.Handle
            End Get
        End Property

        Public ReadOnly Property UserDefinedProperty(name As String) As Object
            Get
                Return UserProperties(name).Value
            End Get
        End Property

        Public ReadOnly Property HatMehrereVorgangspositionsReferenzen As Boolean
            Get
                Return VorgangspositionsReferenzen.Count > 1
            End Get
        End Property

        Public Sub Initialize(typ As Positionstyp)
            Positionstyp = typ
        End Sub

        Public Sub SetArtikel(artikelnummer As String, auspraegungId As Integer)
            Me.Artikelnummer = artikelnummer
            Me.AuspraegungId = auspraegungId
        End Sub

        ''' <summary>Takes over the article, quantities, price, texts, bill of materials and user fields of the line.</summary>
        Public Sub CopyData(quelle As BelegPosition)
            Positionstyp = quelle.Positionstyp
            Artikelnummer = quelle.Artikelnummer
            AuspraegungId = quelle.AuspraegungId
            Menge = quelle.Menge
            MengeBasis = quelle.MengeBasis
            Mengeneinheit = quelle.Mengeneinheit
            Einzelpreis = quelle.Einzelpreis
            Langtext = quelle.Langtext
            Stuecklistentyp = quelle.Stuecklistentyp
            Stueckliste = CloneDataStuecklisteToStueckliste(quelle.Stueckliste)
            For Each f In quelle.UserProperties
                UserProperties(f.Name).Value = f.Value
            Next
        End Sub

        ''' <summary>The stand-in counts in base units only: the quantity follows the base quantity.</summary>
        Public Sub RefreshMenge(ausBasis As Boolean, nachkommastellen As Integer)
            If ausBasis Then Menge = MengeBasis Else MengeBasis = Menge
        End Sub

        Public Function MengeMitMengenart(mengeBasis As Decimal, nachkommastellen As Integer, runden As Boolean) As Decimal
            Return If(runden, Math.Round(mengeBasis, nachkommastellen), mengeBasis)
        End Function

        Public Sub SetVorgangspositionsReferenz(vorgangspositionsHandle As Integer)
            VorgangspositionsReferenzen.Add(New BelegVorgangspositionsReferenz With {.VorgangspositionsHandle = vorgangspositionsHandle, .Menge = Menge, .MengeBasis = MengeBasis})
        End Sub

        ''' <summary>The stand-in keeps no price lists: the unit price stays as it is.</summary>
        Public Sub RefreshArtikelpreis()
        End Sub

        Public Sub Calculate()
            Gesamtpreis = Menge * Einzelpreis
        End Sub

        Public Function CloneDataStuecklisteToStueckliste(quelle As List(Of BelegStueckliste)) As List(Of BelegStueckliste)
            If quelle Is Nothing Then Return New List(Of BelegStueckliste)
            Return quelle.Select(Function(s) CType(s.MemberwiseCloneEntry(), BelegStueckliste)).ToList()
        End Function

    End Class

    ''' <summary>The kind of a document.</summary>
    Public Class Belegart
        Public Sub New(kennzeichen As String)
            Me.Kennzeichen = kennzeichen
            Bezeichnung = kennzeichen
        End Sub
        Public ReadOnly Property Kennzeichen As String
        Public Property Bezeichnung As String
    End Class

    ''' <summary>One component of a line's bill of materials.</summary>
    Public Class BelegStueckliste
        Public Property Artikelnummer As String = ""
        Public Property AuspraegungsHandle As Integer
        Public Property MengeBasis As Decimal
        Public Property MengeBasisNks As Integer
        Public Property ProjektEKPreisPositionsHandle As Integer
        Public Property Einzelpreis As Decimal
        Public Property IstEinzelpreisManuell As Boolean
        Public Property Lagerplatz As LagerPositionCollection
        Public Property Stuecklisten As New List(Of BelegStueckliste)

        Friend Function MemberwiseCloneEntry() As Object
            Return MemberwiseClone()
        End Function
    End Class

    ''' <summary>A line's reference to a line of its process (Vorgang), per reference level.</summary>
    Public Class BelegVorgangspositionsReferenz
        Public Property VorgangspositionsHandle As Integer
        Public Property Menge As Decimal
        Public Property MengeBasis As Decimal
        Public Property ReferenzEbene2 As Integer
        Public Property ReferenzEbene3 As Integer
        Public Property ReferenzEbene4 As Integer
        Public Property ReferenzEbene5 As Integer
    End Class

    Public Class BelegZahlungskondition
        Public Property Faelligkeit As Date
        Public Property Prozent As Decimal
    End Class

    Public Class BelegZuschlag
        Public Property Bezeichnung As String = ""
        Public Property Betrag As Decimal
    End Class

    Public Class BelegStaffelrabatt
        Public Property Bezeichnung As String = ""
        Public Property Prozent As Decimal
    End Class

End Namespace
