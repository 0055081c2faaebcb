' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdeProtokollItem.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    Public Interface _MdeProtokollItem
    End Interface

    Public Interface __MdeProtokollItem
    End Interface

    ''' <summary>
    ''' Every property can be set except oParent and lProtokollTyp. Most fields match the parameters
    ''' of MdeProtokoll.Add, so betrag1 and anzahl2 reappear as cBetrag1 and lAnzahl2; lID and
    ''' lJobID have no parameter there.
    ''' </summary>
    Public Interface MdeProtokollItem
        Inherits _MdeProtokollItem
        ''' <summary>
        ''' oParent leads back to an MdeProtokoll, where lJobID and lProtokollTyp are also declared.
        ''' </summary>
        ReadOnly Property oParent() As belteBex.MdeProtokoll
        ReadOnly Property lProtokollTyp() As belteBex.MDE_PROTOKOLL_TYPEN
        Property cBetrag1() As Decimal
        Property cBetrag2() As Decimal
        Property dtBelegdatum() As Date
        Property lAnzahl1() As Integer
        Property lAnzahl2() As Integer
        Property lBelegID() As Integer
        Property lID() As Integer
        Property lJobID() As Integer
        Property sMDEBelegID() As String
        Property lMdeSessionID() As Integer
        Property nBelegjahr() As Short
        Property sBelegart() As String
        Property sBelegkennzeichen() As String
        Property sBelegnummer() As String
        Property sEmpfaenger() As String
        Property sFehlerText() As String
        Property sMatchcode() As String
        Property sMdeBelegart() As String
        Property sMdeBelegKennzeichen() As String
        Property sMdeMachineID() As String
        Property sWkz() As String
    End Interface

End Namespace
