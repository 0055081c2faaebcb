Imports System.Runtime.InteropServices
Imports belnetor.Sage100.Wawi.Konditionen.Entities

''' <summary>COM list over the conditions of one document line.</summary>
<ProgId("fenvaTor.clsKonditionen"), ClassInterface(ClassInterfaceType.None)>
Public Class Konditionen
    Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of Kondition, KonditionAbfItem)
    Implements fenvaTor.clsKonditionen

    ''' <summary>
    ''' This is ReadOnly and set only by the constructor. GetRealList and GetRealEnumerator hand it
    ''' to the base class, while Count and cErgebnis read it directly.
    ''' </summary>
    Private ReadOnly _realObject As KonditionenAbfItem

    ''' <summary>Set by the host while its price origin shows the demand coverer's purchase price.</summary>
    Public Shared Property IsBedarfsdeckerEinkaufsPreis As Boolean

    Public Sub New(realObject As KonditionenAbfItem)
        _realObject = realObject
    End Sub

    Public Function GetRealObject() As KonditionenAbfItem
        Return _realObject
    End Function

    Protected Overrides ReadOnly Property GetRealList As IList(Of KonditionAbfItem)
        Get
            Return _realObject
        End Get
    End Property

    Protected Overrides ReadOnly Property GetRealEnumerator As IEnumerator
        Get
            Return _realObject.GetEnumerator()
        End Get
    End Property

    ''' <summary>
    ''' This throws NotImplementedException for every key, so entries are reached by index through
    ''' Item and never by String key.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealItem(key As String) As KonditionAbfItem
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    ''' <summary>
    ''' Count reads the wrapped list itself rather than a count kept by the base class.
    ''' </summary>
    Public ReadOnly Property Count As Integer Implements fenvaTor.clsKonditionen.Count
        Get
            Return _realObject.Count
        End Get
    End Property

    ''' <summary>
    ''' This property is Private, yet COM clients reach it through clsKonditionen.Item. It forwards
    ''' the index unchanged to MyBase.Item.
    ''' </summary>
    Private ReadOnly Property clsKonditionen_Item(index As Integer) As fenvaTor.clsKondition Implements fenvaTor.clsKonditionen.Item
        Get
            Return MyBase.Item(index)
        End Get
    End Property

    ''' <summary>
    ''' cErgebnis is a single Decimal read from the wrapped list, separate from the per-entry
    ''' cBetrag values.
    ''' </summary>
    Public ReadOnly Property cErgebnis As Decimal Implements fenvaTor.clsKonditionen.cErgebnis
        Get
            Return _realObject.Ergebnis
        End Get
    End Property

End Class
