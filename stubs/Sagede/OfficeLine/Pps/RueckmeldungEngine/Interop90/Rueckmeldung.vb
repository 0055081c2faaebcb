' Stand-in for the ERP host SDK's COM wrapper of a production feedback
' (Sagede.OfficeLine.Pps.RueckmeldungEngine.Interop90.Rueckmeldung).
Namespace Sagede.OfficeLine.Pps.RueckmeldungEngine.Interop90

    Public Class Rueckmeldung
        Implements OLPpsIRueck90.Rueckmeldung
        Private ReadOnly _realObject As RueckmeldungEngine.Rueckmeldung
        Public Sub New(realObject As RueckmeldungEngine.Rueckmeldung)
            _realObject = realObject
        End Sub
        Public Function GetRealObject() As RueckmeldungEngine.Rueckmeldung
            Return _realObject
        End Function
    End Class

End Namespace
