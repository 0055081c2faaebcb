''' <summary>
''' The coclass interfaces of the cytaRix type library that the interface declarations name, as
''' plain .NET interfaces: each is its class's default interface.
''' </summary>
Public Interface Verleihbuchung
    Inherits _Verleihbuchung
End Interface

Public Interface Verleihbewegungsart
    Inherits _Verleihbewegungsart
End Interface
