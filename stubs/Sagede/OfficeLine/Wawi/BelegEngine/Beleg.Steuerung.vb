' Stand-in for the ERP host SDK's document engine (Sagede.OfficeLine.Wawi.BelegEngine.Beleg and
' BelegPosition): starting a new document, its account, renumbering, the accounting handles and
' value date, and the line's quantity kind, origin line, number, manual price flag and add-in values. Values are held only.
Imports Sagede.OfficeLine.Wawi.BelegBasic

Namespace Sagede.OfficeLine.Wawi.BelegEngine

    Partial Public Class Beleg

        Public Property Matchcode As String = ""
        Public Property Valutadatum As Date
        Public Property FibuHandle As Integer
        Public Property VKFibuHandleWareneinsatz As Integer
        Public Property VKFibuHandleWarenbestand As Integer
        Public Property VKFibuHandleVerrechneteAnzahlung As Integer
        Public Property VKFibuHandleVAROhneLeistungFremdwaehrung As Integer
        Public Property VKFibuHandleVerrechneteAnzahlungOhneLeistung As Integer

        ''' <summary>Starts a new document of the kind (Kennzeichen) on the date in the fiscal year.</summary>
        Public Sub Initialize(kennzeichen As String, belegdatum As Date, belegjahr As Short)
            Me.Kennzeichen = kennzeichen
            Me.Belegdatum = belegdatum
            Me.Belegjahr = belegjahr
        End Sub

        ''' <summary>Sets the recipient's account (the stand-in reads no account defaults).</summary>
        Public Sub SetKonto(konto As String, meldung As Boolean)
            A0Konto = konto
        End Sub

        ''' <summary>Numbers the lines 1, 2, ... in their order.</summary>
        Public Sub Renumber()
            For i = 0 To Positionen.Count - 1
                Positionen(i).Position = i + 1
            Next
        End Sub

        Public Function Validate(meldung As Boolean) As Boolean
            Return Validate()
        End Function

    End Class

    Partial Public Class BelegPosition

        Private _vkUrsprungsHandle As Integer

        Public Property Mengenart As ArtikelMengenart
        Public Property IstEinzelpreisManuell As Boolean
        ''' <summary>Values add-ins keep with the line.</summary>
        Public ReadOnly Property ParameterBag As New Sagede.OfficeLine.Shared.ParameterBag

        ''' <summary>The line this one was made from; a line not made from another is its own origin.</summary>
        Public Property VKUrsprungsHandle As Integer
            Get
                Return If(_vkUrsprungsHandle = 0, Handle, _vkUrsprungsHandle)
            End Get
            Set(value As Integer)
                _vkUrsprungsHandle = value
            End Set
        End Property

        Public ReadOnly Property Positionsnummer As Integer
            Get
                Return Position
            End Get
        End Property

        ''' <summary>The stand-in counts in base units only: the base quantity follows the quantity.</summary>
        Public Sub RefreshBasismenge(ausMenge As Boolean, nachkommastellen As Integer)
            MengeBasis = Menge
        End Sub

    End Class

End Namespace
