Namespace My.Resources

    ''' <summary>The library's texts (Resources.resx).</summary>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("belnetor.OfficeLine.Wawi.WiederBelege.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property errAbbruchAusCommonMethod() As String
            Get
                Return ResourceManager.GetString("errAbbruchAusCommonMethod")
            End Get
        End Property

        Friend ReadOnly Property errBelegdatumX0AusserhalbGeschaeftsjahrX1() As String
            Get
                Return ResourceManager.GetString("errBelegdatumX0AusserhalbGeschaeftsjahrX1")
            End Get
        End Property

        Friend ReadOnly Property UserFieldBelegPositionPruefungIntervallBelege() As String
            Get
                Return ResourceManager.GetString("UserFieldBelegPositionPruefungIntervallBelege")
            End Get
        End Property

    End Module

End Namespace
