' Stand-in for the ERP host SDK's COM wrapper of a keyed list of production feedbacks
' (Sagede.OfficeLine.Pps.RueckmeldungEngine.Interop90.RueckmeldungCollection).
Namespace Sagede.OfficeLine.Pps.RueckmeldungEngine.Interop90

    Public Class RueckmeldungCollection
        Private ReadOnly _realObject As RueckmeldungEngine.RueckmeldungDictionary
        Public Sub New(realObject As RueckmeldungEngine.RueckmeldungDictionary)
            _realObject = realObject
        End Sub
        Public Function GetRealObject() As RueckmeldungEngine.RueckmeldungDictionary
            Return _realObject
        End Function
        Public ReadOnly Property Count As Integer
            Get
                Return _realObject.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(key As String) As Rueckmeldung
            Get
                Return New Rueckmeldung(_realObject(key))
            End Get
        End Property
    End Class

End Namespace
