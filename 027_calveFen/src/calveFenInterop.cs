/*
 * Declares COM interfaces through which managed code drives an external component: a keyed
 * collection, the item type it holds, a provider that loads, deletes and checks records by a
 * string key and also saves them, and a record type with editable fields. Each interface is marked
 * ComImport with a fixed Guid and TypeIdentifier, so calls go to the native object by interface
 * identity and vtable slot, with no managed bodies. An item is addressed by three values, an int,
 * a string and an int, which oAdd, oLoadItem, the item's bLoad, Initialize2 and sMakeKey all take
 * in that order. Strings cross as BSTR, amounts as CURRENCY and index arguments as VARIANT.
 */
namespace calveFen {
    using System;
    using System.Runtime.InteropServices;
    using System.Collections;
    using System.Runtime.CompilerServices;
    
    
    /// <summary>
    /// The Guid must equal the interface ID the component registers, since QueryInterface matches
    /// on it. Members map to vtable slots in declaration order, so reordering, inserting or
    /// deleting a member would make later calls land on the wrong native method.
    /// </summary>
    [Guid("A1E4ED4E-2445-4DBB-8D3E-C502CBB2535C")]
    [TypeIdentifier()]
    [ComImport()]
    public interface _abaLpBestandsGrenzen : IEnumerable {
        /// <summary>
        /// InternalCall marks this as having no managed body; the runtime forwards the call through
        /// the COM vtable. The returned item comes back as an interface pointer wrapped in a
        /// runtime callable wrapper.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809345)]
        [return: MarshalAs(UnmanagedType.Interface)]
        abaLpBestandsGrenze oAdd(
                        [In()] int lPlatzID, 
                        [In()] [MarshalAs(UnmanagedType.BStr)] string sArtikelnummer, 
                        [In()] int lAuspraegungID);
        
        /// <summary>
        /// DispId 0 makes this the default member, so late-bound callers can write collection(key)
        /// without naming it. The index is passed as a VARIANT, so either a number or a string can
        /// be given.
        /// </summary>
        [DispId(0)]
        abaLpBestandsGrenze this[
            [In()] 
            [MarshalAs(UnmanagedType.Struct)] 
            object Index] {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        
        /// <summary>
        /// Takes no arguments and returns nothing, so success can only be seen afterwards, for
        /// example through Count.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809346)]
        void Clear();
        
        /// <summary>
        /// Read-only; there is no setter, so the number of items changes only through the
        /// collection's own methods.
        /// </summary>
        [DispId(1745027072)]
        int Count {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027072)]
            get;
        }
        
        /// <summary>
        /// Like the indexer, the argument travels as a VARIANT, so it can take the same kinds of
        /// index values the indexer does.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809347)]
        void Remove(
                        [In()] 
                        [MarshalAs(UnmanagedType.Struct)] 
                        object Index);
        
        /// <summary>
        /// DispId -4 is the standard enumeration ID. The custom marshaler wraps the native
        /// IEnumVARIANT in a .NET IEnumerator, which is what lets foreach walk the collection; the
        /// new keyword hides the IEnumerable method with this COM-backed one.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, Cu" +
            "stomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a" +
            "3a")]
        new System.Collections.IEnumerator GetEnumerator();
        
        /// <summary>
        /// Takes the Mandant object by interface pointer; the collection's other members take no
        /// Mandant of their own.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809348)]
        void Initialize(
                        [In()] 
                        [MarshalAs(UnmanagedType.Interface)] 
                        OLSysIInterop90.Mandant oMan);
        
        /// <summary>
        /// The clause is passed through as a single BSTR. The bool result is marshaled as a
        /// VARIANT_BOOL, where true crosses as -1 and false as 0.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809349)]
        bool bLoad([In()] [MarshalAs(UnmanagedType.BStr)] string sClause);
        
        /// <summary>
        /// Takes the same three key values as oAdd in the same order, but a separate DispId, so the
        /// two reach different native methods.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809350)]
        [return: MarshalAs(UnmanagedType.Interface)]
        abaLpBestandsGrenze oLoadItem(
                        [In()] int lPlatzID, 
                        [In()] [MarshalAs(UnmanagedType.BStr)] string sArtikelnummer, 
                        [In()] int lAuspraegungID);
        
        /// <summary>
        /// Returns a VARIANT_BOOL and takes no arguments, so it acts on whatever the collection
        /// currently holds.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809351)]
        bool bSave();
    }
    
    /// <summary>
    /// Same binding rules as the collection interface: the Guid must match and member order fixes
    /// each vtable slot.
    /// </summary>
    [Guid("55177585-47DD-4E0F-9166-DBF2CB4562AF")]
    [TypeIdentifier()]
    [ComImport()]
    public interface _abaLpBestandsGrenze {
        /// <summary>
        /// Read-write, so the back reference to the owning collection can be replaced by the caller
        /// as well as read.
        /// </summary>
        [DispId(1745027091)]
        abaLpBestandsGrenzen oParent {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027091)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027091)]
            [param: In()]
            [param: MarshalAs(UnmanagedType.Interface)]
            set;
        }
        
        /// <summary>
        /// Initialize2 below takes this same Mandant plus the three key values.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809364)]
        void Initialize(
                        [In()] 
                        [MarshalAs(UnmanagedType.Interface)] 
                        OLSysIInterop90.Mandant oMan);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809365)]
        void Initialize2(
                        [In()] 
                        [MarshalAs(UnmanagedType.Interface)] 
                        OLSysIInterop90.Mandant oMan, 
                        [In()] int lPlatzID, 
                        [In()] 
                        [MarshalAs(UnmanagedType.BStr)] 
                        string sArtikelnummer, 
                        [In()] int lAuspraegungID);
        
        /// <summary>
        /// The three key values mirror those of Initialize2 and sMakeKey, in the same int, string,
        /// int order.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809366)]
        bool bLoad(
                        [In()] int lPlatzID, 
                        [In()] 
                        [MarshalAs(UnmanagedType.BStr)] 
                        string sArtikelnummer, 
                        [In()] int lAuspraegungID);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809367)]
        bool bSave();
        
        /// <summary>
        /// Returns nothing, so unlike bLoad and bSave it gives no result to check.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809368)]
        void Delete();
        
        /// <summary>
        /// Read-only key string, while sMakeKey below builds a key from the three values passed to
        /// it rather than from the item's own fields.
        /// </summary>
        [DispId(1745027090)]
        string sKey {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027090)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809369)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string sMakeKey(
                        [In()] int lPlatzID, 
                        [In()] 
                        [MarshalAs(UnmanagedType.BStr)] 
                        string sArtikelnummer, 
                        [In()] int lAuspraegungID);
        
        /// <summary>
        /// The three key fields are read-only here, so after loading an item its key cannot be
        /// changed through this interface.
        /// </summary>
        [DispId(1745027089)]
        int lPlatzID {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027089)]
            get;
        }
        
        [DispId(1745027088)]
        string sArtikelnummer {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027088)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        
        [DispId(1745027087)]
        int lAuspraegungID {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027087)]
            get;
        }
        
        [DispId(1745027086)]
        string sVariante {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027086)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        
        [DispId(1745027085)]
        string sBezeichnung1 {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027085)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        
        [DispId(1745027084)]
        string sLME {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027084)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        
        /// <summary>
        /// A 16-bit value, matching a COM short.
        /// </summary>
        [DispId(1745027083)]
        short nDezimalstellenLager {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027083)]
            get;
        }
        
        /// <summary>
        /// Marshaled as COM CURRENCY, a 64-bit integer counting ten-thousandths, so only four
        /// decimal places survive; 12.5 crosses as 125000. A decimal outside the CURRENCY range
        /// cannot be converted and raises an OverflowException.
        /// </summary>
        [DispId(1745027082)]
        decimal cMindestbestand {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027082)]
            [return: MarshalAs(UnmanagedType.Currency)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027082)]
            [param: In()]
            [param: MarshalAs(UnmanagedType.Currency)]
            set;
        }
        
        [DispId(1745027081)]
        decimal cMaximalMenge {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027081)]
            [return: MarshalAs(UnmanagedType.Currency)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027081)]
            [param: In()]
            [param: MarshalAs(UnmanagedType.Currency)]
            set;
        }
        
        [DispId(1745027080)]
        decimal cGebindefaktor {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027080)]
            [return: MarshalAs(UnmanagedType.Currency)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027080)]
            [param: In()]
            [param: MarshalAs(UnmanagedType.Currency)]
            set;
        }
        
        [DispId(1745027079)]
        decimal cKommAusVorratAbMenge {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027079)]
            [return: MarshalAs(UnmanagedType.Currency)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027079)]
            [param: In()]
            [param: MarshalAs(UnmanagedType.Currency)]
            set;
        }
        
        [DispId(1745027078)]
        string sLagerplatz {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027078)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        
        [DispId(1745027077)]
        string sLagerkennung {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027077)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        
        [DispId(1745027076)]
        string sStandort {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027076)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        
        [DispId(1745027075)]
        string sStandortLagerkennung {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027075)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        
        [DispId(1745027074)]
        int lStandortBasisLagerplatzID {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027074)]
            get;
        }
        
        /// <summary>
        /// Among this interface's bool properties, only this one and bDirty below can be set.
        /// </summary>
        [DispId(1745027073)]
        bool bAktiv {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027073)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027073)]
            set;
        }
        
        /// <summary>
        /// Writable from outside, so a caller can set or clear this flag directly.
        /// </summary>
        [DispId(1745027072)]
        bool bDirty {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027072)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027072)]
            set;
        }
        
        /// <summary>
        /// Releases resources on the native side, which is separate from releasing the runtime
        /// callable wrapper itself.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809370)]
        void Dispose();
    }
    
    /// <summary>
    /// Each method here takes the Mandant on every call instead of through a separate Initialize,
    /// and records are addressed by one BSTR key rather than the three-part key of the collection.
    /// </summary>
    [Guid("AAEE1BA8-BDEE-4124-9798-DD4EA37D04B4")]
    [TypeIdentifier()]
    [ComImport()]
    public interface _VersandartenDataProv {
        /// <summary>
        /// Returns the loaded record as an interface pointer, given the Mandant and the string key.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809344)]
        [return: MarshalAs(UnmanagedType.Interface)]
        abaVersandart oLoadVersandart([In()] [MarshalAs(UnmanagedType.Interface)] OLSysIInterop90.Mandant oMan, [In()] [MarshalAs(UnmanagedType.BStr)] string sKey);
        
        /// <summary>
        /// Takes the whole record object rather than a key, so the key is whatever the passed
        /// record carries.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809345)]
        void SaveVersandart([In()] [MarshalAs(UnmanagedType.Interface)] OLSysIInterop90.Mandant oMan, [In()] [MarshalAs(UnmanagedType.Interface)] abaVersandart oVersandart);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809346)]
        void DeleteVersandart([In()] [MarshalAs(UnmanagedType.Interface)] OLSysIInterop90.Mandant oMan, [In()] [MarshalAs(UnmanagedType.BStr)] string sKey);
        
        /// <summary>
        /// Returns a VARIANT_BOOL.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809347)]
        bool VersandartExists([In()] [MarshalAs(UnmanagedType.Interface)] OLSysIInterop90.Mandant oMan, [In()] [MarshalAs(UnmanagedType.BStr)] string sKey);
    }
    
    /// <summary>
    /// Same ComImport binding as the other interfaces, so declaration order must stay as it is.
    /// </summary>
    [Guid("D89609CD-AD5E-4483-AA89-A90CC383A752")]
    [TypeIdentifier()]
    [ComImport()]
    public interface _abaVersandart {
        /// <summary>
        /// Takes only the Mandant, like the collection's Initialize.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809351)]
        void Initialize([In()] [MarshalAs(UnmanagedType.Interface)] OLSysIInterop90.Mandant oMan);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809352)]
        void Clear();
        
        [DispId(1745027078)]
        string sVersandart {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027078)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027078)]
            [param: In()]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }
        
        /// <summary>
        /// Read-only, unlike the string fields around it, which all have setters.
        /// </summary>
        [DispId(1745027077)]
        int lGruppeTyp {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027077)]
            get;
        }
        
        [DispId(1745027076)]
        string sVersender {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027076)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027076)]
            [param: In()]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }
        
        [DispId(1745027075)]
        string sVersenderBezeichnung {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027075)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027075)]
            [param: In()]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }
        
        /// <summary>
        /// Typed with Versandarten both ways, so setting it goes through that type rather than a
        /// raw number.
        /// </summary>
        [DispId(1745027074)]
        Versandarten nVersendungsart {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027074)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027074)]
            set;
        }
        
        /// <summary>
        /// Read-only reference to a collection object, so entries are changed through the returned
        /// collection, not by replacing it.
        /// </summary>
        [DispId(1745027073)]
        OLSysIInterop90.UserPropertyCollection UserProperties {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1745027073)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        
        /// <summary>
        /// Same native cleanup call as on the item interface, separate from releasing the wrapper.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809353)]
        void Dispose();
    }
}
