' The lorroNix type library's interfaces of the wrappers jallaRexCol (load carriers of a pallet),
' jallaRexCon (load carriers of a document), abaChargen (batches of a pallet line) and abaKomBeleg
' (picking document), and the obvetor interfaces the embedded part names, as plain .NET interfaces.
Namespace Global.lorroNix

    Public Interface _jallaRexCol
        ReadOnly Property Count As Integer
        Default ReadOnly Property Item(ByVal Index As Integer) As jallaRexPos
        Sub Add(ByVal oItem As jallaRexPos)
        Sub Remove(ByVal lIndex As Integer)
        Function GetEnumerator() As IEnumerator
    End Interface

    Public Interface jallaRexCol
        Inherits _jallaRexCol
    End Interface

    Public Interface _jallaRexCon
        ReadOnly Property colLadungstraeger As jallaRexCol
    End Interface

    Public Interface jallaRexCon
        Inherits _jallaRexCon
    End Interface

    Public Interface _abaChargen
        ReadOnly Property Count As Integer
        Default ReadOnly Property Item(ByVal Index As Integer) As OLAbfILager90.ChargenEintrag
        Sub Add(ByVal sCharge As String, ByVal cMenge As Decimal)
        Function goGetChargenEintraegeCollection() As OLAbfILager90.ChargenEintraege
    End Interface

    Public Interface abaChargen
        Inherits _abaChargen
    End Interface

    Public Interface abaKomBeleg
        Inherits _obvetorKomBeleg
    End Interface

    Public Interface obvetorPalette
    End Interface

    Public Interface obvetorCharge
        Inherits _obvetorCharge
    End Interface

    Public Interface obvetorChargen
        Inherits _obvetorChargen
    End Interface

End Namespace
