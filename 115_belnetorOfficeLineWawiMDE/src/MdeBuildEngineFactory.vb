' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeBuildEngineFactory.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBuildEngineFactory

        Public Shared Function CreateBuildEngine(oMan As Sagede.OfficeLine.Engine.Mandant, nBelegjahr As Short, oMdeBeleg As MdeBeleg, errors As Object, bAutoVerarbeiten As Boolean) As Object
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
