' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdeProtokoll.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    Public Interface _MdeProtokoll
    End Interface

    Public Interface __MdeProtokoll
    End Interface

    ''' <summary>
    ''' Log items can be read and removed either by Integer index or by String key.
    ''' </summary>
    Public Interface MdeProtokoll
        Inherits _MdeProtokoll
        Inherits System.Collections.IEnumerable
        ''' <summary>
        ''' lJobID and lProtokollTyp can be set here, while MdeProtokollItem exposes lProtokollTyp
        ''' read-only.
        ''' </summary>
        Property lJobID() As Integer
        Property lProtokollTyp() As belteBex.MDE_PROTOKOLL_TYPEN
        ReadOnly Property ItemByKey(ByVal key As String) As belteBex.MdeProtokollItem
        ReadOnly Property ItemByIndex(ByVal index As Integer) As belteBex.MdeProtokollItem
        ReadOnly Property Count() As Integer
        Sub RemoveByIndex(ByVal index As Integer)
        Sub RemoveByKey(ByVal key As String)
        ''' <summary>
        ''' Add takes every value of a log entry as its own parameter, with the key last, and
        ''' returns the new MdeProtokollItem. belegjahr is a Short and belegdatum a Date, matching
        ''' nBelegjahr and dtBelegdatum on the item.
        ''' </summary>
        Function Add(ByVal mdeMachineID As String, ByVal mdeSessionID As Integer, ByVal mdeBelegID As String, ByVal mdeBelegArt As String, ByVal mdeBelegKennzeichen As String, ByVal wkz As String, ByVal betrag1 As Decimal, ByVal betrag2 As Decimal, ByVal anzahl1 As Integer, ByVal anzahl2 As Integer, ByVal empfaenger As String, ByVal matchcode As String, ByVal belegjahr As Short, ByVal belegdatum As Date, ByVal belegID As Integer, ByVal belegnummer As String, ByVal belegkennzeichen As String, ByVal belegart As String, ByVal fehlerText As String, ByVal key As String) As belteBex.MdeProtokollItem
        ''' <summary>
        ''' bInitialize, which takes the client's Mandant, and bSave both report their outcome as a
        ''' Boolean.
        ''' </summary>
        Function bInitialize(ByVal man As OLSysIInterop90.Mandant) As Boolean
        Function bSave() As Boolean
        Sub Clear()
        Function GetEnumerator() As IEnumerator
    End Interface

End Namespace
