' Own type library belteBex: the list of ERP documents a release made (for printing), as a plain .NET interface.
Namespace Global.belteBex

    Public Interface AbfBelege
        ReadOnly Property Count As Integer
        ReadOnly Property Item(index As Object) As OLAbfIBeleg90.AbfBeleg
    End Interface

End Namespace
