Imports System.Runtime.InteropServices
Imports selveZo

Namespace belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Interop

    ''' <summary>COM wrapper of the rough plan's export (a semicolon separated file Excel opens).</summary>
    <ProgId("selveZo.ExportManager")>
    <ComDefaultInterface(GetType(_ExportManager))>
    <Guid("4a9d2c6e-3f71-4b58-9c0e-8e5b1d7a2f34")>
    <ClassInterface(ClassInterfaceType.None)>
    Public Class ExportManager
        Implements selveZo.ExportManager

        ''' <summary>
        ''' Starts as an empty instance so the read-only properties can answer before Initialize.
        ''' Initialize then replaces it, so any collections set through SetCollectionGrobplanAp or
        ''' SetCollectionGrundproduktion beforehand are dropped; the setters must therefore follow
        ''' Initialize.
        ''' </summary>
        Private _realObject As New Grobplan.ExportManager()

        Public Function GetRealObject() As Grobplan.ExportManager
            Return _realObject
        End Function

        ReadOnly Property FileName As String Implements _ExportManager.FileName
            Get
                Return _realObject.FileName
            End Get
        End Property
        ReadOnly Property Errors As OLSysIInterop90.ErrorCollection Implements _ExportManager.Errors
            Get
                ' Each read builds a new Interop90 ErrorCollection around the export object's
                ' errors.
                Return New Sagede.OfficeLine.Interop90.ErrorCollection(_realObject.Errors)
            End Get
        End Property
        ReadOnly Property ExcelExportModus As Integer Implements _ExportManager.ExcelExportModus
            Get
                Return _realObject.ExcelExportModus
            End Get
        End Property
        Sub Initialize(man As OLSysIInterop90.Mandant, FileName As String, ExcelExportModus As Integer) Implements _ExportManager.Initialize
            ' FileName goes through COMInteropHelper.HandleString before use, as the incoming COM
            ' strings in the other wrappers do.
            Sagede.Core.Tools.COMInteropHelper.HandleString(FileName)
            ' DirectCast requires man to be the Sagede.OfficeLine.Interop90.Mandant wrapper. Any
            ' other implementation raises InvalidCastException here, before the previous export
            ' object is replaced.
            _realObject = New Grobplan.ExportManager(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, FileName, ExcelExportModus)
        End Sub
        Sub SetCollectionGrobplanAp(grobplanApCollection As GrobplApCol) Implements _ExportManager.SetCollectionGrobplanAp
            ' The argument must be this assembly's GrobplanApCollection wrapper; passing Nothing
            ' casts to Nothing and then fails at GetRealObject with NullReferenceException.
            _realObject.GrobplanApCollection = CType(grobplanApCollection, GrobplanApCollection).GetRealObject()
        End Sub
        Sub SetCollectionGrundproduktion(grobplanIvGrundproduktionCollection As GrobplIvGrundprodCol) Implements _ExportManager.SetCollectionGrundproduktion
            ' The same cast rule applies to the base-production collection: it must be a
            ' GrobplanIvGrundproduktionCollection, and Nothing fails at GetRealObject.
            _realObject.GrundproduktionCollection = CType(grobplanIvGrundproduktionCollection, GrobplanIvGrundproduktionCollection).GetRealObject()
        End Sub
        Sub ExportToExcel() Implements _ExportManager.ExportToExcel
            _realObject.ExportToExcel()
        End Sub
    End Class

    ''' <summary>COM wrapper of the rough plan's basic functions.</summary>
    <ProgId("selveZo.BasicFunctions")>
    <ComDefaultInterface(GetType(_BasicFunctions))>
    <Guid("7f0b3e59-a6c2-4d1e-b8f4-2c9a5e6d1b87")>
    <ClassInterface(ClassInterfaceType.None)>
    Public Class BasicFunctions
        Implements selveZo.BasicFunctions

        Function GetIntervallDauer(man As OLSysIInterop90.Mandant) As GrobplanIntervallDauer Implements _BasicFunctions.GetIntervallDauer
            ' The interval duration the rough plan reports for the mandant is cast to the
            ' COM-visible GrobplanIntervallDauer type before it is returned.
            Return CType(Grobplan.BasicFunctions.GetIntervallDauer(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject), GrobplanIntervallDauer)
        End Function
        Function ValidateIntervall(man As OLSysIInterop90.Mandant, intervall As Date) As Boolean Implements _BasicFunctions.ValidateIntervall
            ' Holds no state: both methods unwrap the mandant the same way and call the
            ' class-level functions of Grobplan.BasicFunctions.
            Return Grobplan.BasicFunctions.ValidateIntervall(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, intervall)
        End Function
    End Class

End Namespace
