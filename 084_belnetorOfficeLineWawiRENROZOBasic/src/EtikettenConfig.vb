' Own package belnetor.OfficeLine.Wawi.RENROZO.Basic: the label configuration of an article (per customer account).
Namespace belnetor.OfficeLine.Wawi.RENROZO.Basic

    Partial Public Class EtikettenConfig
    End Class

End Namespace
