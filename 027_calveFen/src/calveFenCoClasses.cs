namespace calveFen {
    /// <summary>
    /// The coclass interfaces of the calveFen type library that the interface declarations name,
    /// as plain .NET interfaces: each is its class's default interface.
    /// </summary>
    public interface abaLpBestandsGrenzen : _abaLpBestandsGrenzen {
    }

    public interface abaLpBestandsGrenze : _abaLpBestandsGrenze {
    }

    public interface abaVersandart : _abaVersandart {
    }

    /// <summary>
    /// Kind of dispatch of a shipping method (abaVersandart.nVersendungsart). No code names its
    /// members, so none are declared.
    /// </summary>
    public enum Versandarten {
    }
}
