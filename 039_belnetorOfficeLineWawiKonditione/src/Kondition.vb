Imports System.Runtime.InteropServices
Imports belnetor.Sage100.Wawi.Konditionen.Entities

''' <summary>COM view of one condition of a document line.</summary>
<ProgId("fenvaTor.clsKondition"), ClassInterface(ClassInterfaceType.None)>
Public Class Kondition
    Implements fenvaTor.clsKondition

    ''' <summary>
    ''' This is set once by the constructor. Every property reads through to this item, and none
    ''' writes back.
    ''' </summary>
    Private ReadOnly _realObject As KonditionAbfItem

    ''' <summary>
    ''' With no parameterless constructor, COM cannot create the class from its ProgId. Instances
    ''' are made in .NET code around an existing KonditionAbfItem.
    ''' </summary>
    Public Sub New(realObject As KonditionAbfItem)
        _realObject = realObject
    End Sub

    Public Function GetRealObject() As KonditionAbfItem
        Return _realObject
    End Function

    ''' <summary>
    ''' nEbene, sBezeichnung, cProzentsatz and cBetrag are read-only, matching clsKondition, which
    ''' declares no setters.
    ''' </summary>
    Public ReadOnly Property nEbene As Short Implements fenvaTor.clsKondition.nEbene
        Get
            Return _realObject.Ebene
        End Get
    End Property

    Public ReadOnly Property sBezeichnung As String Implements fenvaTor.clsKondition.sBezeichnung
        Get
            Return _realObject.Bezeichnung
        End Get
    End Property

    Public ReadOnly Property cProzentsatz As Decimal Implements fenvaTor.clsKondition.cProzentsatz
        Get
            Return _realObject.Prozentsatz
        End Get
    End Property

    Public ReadOnly Property cBetrag As Decimal Implements fenvaTor.clsKondition.cBetrag
        Get
            Return _realObject.Betrag
        End Get
    End Property

End Class
