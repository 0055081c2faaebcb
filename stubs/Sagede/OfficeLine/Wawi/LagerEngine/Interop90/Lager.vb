' Stand-in for the ERP host SDK's COM wrappers of stock objects
' (Sagede.OfficeLine.Wawi.LagerEngine.Interop90): each holds its .NET object (New(real), GetRealObject).
Namespace Sagede.OfficeLine.Wawi.LagerEngine.Interop90

    Public Class ChargenEintrag
        Implements OLAbfILager90.ChargenEintrag
        Private ReadOnly _realObject As LagerEngine.ChargenEintrag
        Public Sub New(realObject As LagerEngine.ChargenEintrag)
            _realObject = realObject
        End Sub
        Public Function GetRealObject() As LagerEngine.ChargenEintrag
            Return _realObject
        End Function
    End Class

    Public Class ChargenEintragCollection
        Implements OLAbfILager90.ChargenEintraege
        Private ReadOnly _realObject As LagerEngine.ChargenEintragCollection
        Public Sub New(realObject As LagerEngine.ChargenEintragCollection)
            _realObject = realObject
        End Sub
        Public Function GetRealObject() As LagerEngine.ChargenEintragCollection
            Return _realObject
        End Function
        Public ReadOnly Property Count As Integer Implements OLAbfILager90.ChargenEintraege.Count
            Get
                Return _realObject.Count
            End Get
        End Property
    End Class

    Public Class SeriennummernEintrag
        Implements OLAbfILager90.SeriennummernEintrag
        Private ReadOnly _realObject As LagerEngine.SeriennummernEintrag
        Public Sub New(realObject As LagerEngine.SeriennummernEintrag)
            _realObject = realObject
        End Sub
        Public Function GetRealObject() As LagerEngine.SeriennummernEintrag
            Return _realObject
        End Function
    End Class

    Public Class SeriennummernEintragCollection
        Implements OLAbfILager90.SeriennummernEintraege
        Private ReadOnly _realObject As LagerEngine.SeriennummernEintragCollection
        Public Sub New(realObject As LagerEngine.SeriennummernEintragCollection)
            _realObject = realObject
        End Sub
        Public Function GetRealObject() As LagerEngine.SeriennummernEintragCollection
            Return _realObject
        End Function
        Public ReadOnly Property Count As Integer Implements OLAbfILager90.SeriennummernEintraege.Count
            Get
                Return _realObject.Count
            End Get
        End Property
    End Class

    Public Class AbfLagerPosition
        Implements OLAbfILager90.clsAbfLagerPosition
        Private ReadOnly _realObject As LagerEngine.LagerPosition
        Public Sub New(realObject As LagerEngine.LagerPosition)
            _realObject = realObject
        End Sub
        Public Function GetRealObject() As LagerEngine.LagerPosition
            Return _realObject
        End Function
    End Class

    Public Class LagerPositionCollection
        Implements OLAbfILager90.LagerpositionCollection
        Private ReadOnly _realObject As LagerEngine.LagerPositionCollection
        Public Sub New(realObject As LagerEngine.LagerPositionCollection)
            _realObject = realObject
        End Sub
        Public Function GetRealObject() As LagerEngine.LagerPositionCollection
            Return _realObject
        End Function
        Public ReadOnly Property Count As Integer Implements OLAbfILager90.LagerpositionCollection.Count
            Get
                Return _realObject.Count
            End Get
        End Property
    End Class

    Public Class AbfLagerplatzBuchung
        Implements OLAbfILager90.clsAbfLagerplatzBuchung
        Private ReadOnly _realObject As LagerEngine.LagerplatzBuchung
        Public Sub New(realObject As LagerEngine.LagerplatzBuchung)
            _realObject = realObject
        End Sub
        Public Function GetRealObject() As LagerEngine.LagerplatzBuchung
            Return _realObject
        End Function
    End Class

End Namespace
