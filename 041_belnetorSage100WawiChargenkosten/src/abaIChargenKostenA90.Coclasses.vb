' The classes also implement their coclass interfaces (abaIChargenKostenA90.X), the types the library hands out and
' takes (FaKostenManager, RecalcKostenPps, the cost lists' items).

Partial Public Class [IFaKostenmanager]
    Implements abaIChargenKostenA90.IFaKostenManager
End Class

Partial Public Class [IRMKosten]
    Implements abaIChargenKostenA90.IRMKosten
End Class

Partial Public Class [RecalcOptions]
    Implements abaIChargenKostenA90.RecalcOptions
End Class
