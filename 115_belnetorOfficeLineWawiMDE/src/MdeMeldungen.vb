' Errors and warnings of the MDE objects (document, position, references, production feedback), read from the
' object's ApplicationStateInfo.
Imports Sagede.OfficeLine.Shared

Namespace belnetor.OfficeLine.Wawi.MDE

    ''' <summary>
    ''' Derived classes supply Meldungsliste. Every member here treats Nothing as an object with no
    ''' messages.
    ''' </summary>
    Public MustInherit Class MdeMeldungen

        ''' <summary>The messages of the object; Nothing while it holds none.</summary>
        Protected MustOverride ReadOnly Property Meldungsliste As ApplicationStateInfo

        ''' <summary>
        ''' True only if at least one entry has Error severity. False when the list is Nothing or
        ''' empty.
        ''' </summary>
        Public ReadOnly Property istFehler As Boolean
            Get
                Return Meldungsliste IsNot Nothing AndAlso Meldungsliste.Any(Function(e) e.Severity = ApplicationStateSeverity.Error)
            End Get
        End Property

        Public ReadOnly Property istWarnung As Boolean
            Get
                Return Meldungsliste IsNot Nothing AndAlso Meldungsliste.Any(Function(e) e.Severity = ApplicationStateSeverity.Warning)
            End Get
        End Property

        ''' <summary>
        ''' Joins the error descriptions with del and returns an empty string when there are none.
        ''' For example, errors "A" and "B" with "; " give "A; B".
        ''' </summary>
        Public Function Fehler(del As String) As String
            Return Texte(ApplicationStateSeverity.Error, del)
        End Function

        Public Function Warnungen(del As String) As String
            Return Texte(ApplicationStateSeverity.Warning, del)
        End Function

        ''' <summary>
        ''' Selects only entries of exactly the given severity, keeping the list's order. Entries of
        ''' other severities are ignored.
        ''' </summary>
        Private Function Texte(schwere As ApplicationStateSeverity, del As String) As String
            If Meldungsliste Is Nothing Then Return ""
            Return String.Join(del, Meldungsliste.Where(Function(e) e.Severity = schwere).Select(Function(e) e.Description))
        End Function

        ''' <summary>
        ''' Empties the existing list in place rather than replacing it. When the list is Nothing,
        ''' it stays Nothing.
        ''' </summary>
        Protected Sub MeldungenLeeren()
            If Meldungsliste IsNot Nothing Then Meldungsliste.Clear()
        End Sub

    End Class

End Namespace
