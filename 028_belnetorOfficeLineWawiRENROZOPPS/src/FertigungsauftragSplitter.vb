Imports System.Runtime.InteropServices

''' <summary>
''' Registers the splitter wrapper for COM under its ProgId. With ClassInterfaceType.None, COM
''' clients see only the default interface _FertigungsauftragSplitter, so any member they call must
''' also be declared there.
''' </summary>
<ProgId("brileVo.FertigungsauftragSplitter")> _
<ClassInterface(ClassInterfaceType.None)> _
<ComDefaultInterface(GetType(brileVo._FertigungsauftragSplitter))> _
<Guid("6028e554-c54d-48dd-a8eb-dfbf63e9d77b")> _
Public Class FertigungsauftragSplitter
  Implements brileVo.FertigungsauftragSplitter


#Region "Fields"
  ''' <summary>
  ''' Every member forwards to this object. Initialize replaces it, so a reference taken earlier
  ''' through GetRealObject keeps pointing at the old splitter.
  ''' </summary>
  Private _realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.FertigungsauftragSplitter
#End Region

#Region "Constructor"
  ''' <summary>
  ''' COM creation by ProgId needs this parameterless constructor. The default splitter it builds is
  ''' discarded when Initialize runs.
  ''' </summary>
  Public Sub New()
    Me._realObject = New belnetor.OfficeLine.Wawi.RENROZO.PPS.FertigungsauftragSplitter()
  End Sub

  ''' <summary>
  ''' Lets .NET code wrap a splitter it already holds; the object is stored as given, without a copy
  ''' or a check.
  ''' </summary>
  Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.FertigungsauftragSplitter)
    Me._realObject = realObject

  End Sub
#End Region


  ''' <summary>
  ''' Hands .NET callers the wrapped splitter, which is the object other wrappers obtain when they
  ''' unwrap this one.
  ''' </summary>
  Public Function GetRealObject() As Wawi.RENROZO.PPS.FertigungsauftragSplitter
    Return Me._realObject
  End Function

#Region "COM-Members"

  Public Property Einlasten() As Boolean Implements brileVo._FertigungsauftragSplitter.Einlasten
    Get
      Return Me._realObject.Einlasten
    End Get
    Set(ByVal Value As Boolean)
      Me._realObject.Einlasten = Value
    End Set

  End Property

  ''' <summary>
  ''' Each read builds a new Interop90 ErrorCollection over the current object's Errors. After
  ''' Initialize, it therefore reports the new splitter's errors, not those of the one it replaced.
  ''' </summary>
  Public ReadOnly Property Errors() As OLSysIInterop90.ErrorCollection Implements brileVo._FertigungsauftragSplitter.Errors
    Get
      Return New Sagede.OfficeLine.Interop90.ErrorCollection(Me._realObject.Errors)
    End Get
  End Property

  Public Sub Execute() Implements brileVo._FertigungsauftragSplitter.Execute
    Me._realObject.Execute()
  End Sub

  Public Sub AddNewFa(ByVal fertigungsmenge As Decimal) Implements brileVo._FertigungsauftragSplitter.AddNewFa
    Me._realObject.AddNewFa(fertigungsmenge)
  End Sub


  ''' <summary>
  ''' teilerModus is ByRef here and in the forwarded call, so whatever value SplitPrepare leaves in
  ''' it is returned to the COM caller.
  ''' </summary>
  Public Sub SplitPrepare(ByVal Factor As Decimal, ByRef teilerModus As abaIRueckBasic90.FertigungsauftragSplitModus) Implements brileVo._FertigungsauftragSplitter.SplitPrepare
    Me._realObject.SplitPrepare(Factor, teilerModus)
  End Sub

  Public ReadOnly Property FaBelege() As brileVo.rendaTroCol Implements brileVo._FertigungsauftragSplitter.FaBelege
    Get
      ' Every read wraps the current order list in a new FertigungsauftragCol.
      Return New FertigungsauftragCol(Me._realObject.FaBelege)
    End Get
  End Property

  Public ReadOnly Property Dezimalstellen() As Short Implements brileVo._FertigungsauftragSplitter.Dezimalstellen
    Get
      Return Me._realObject.Dezimalstellen
    End Get
  End Property

  Public Property mitUnterbaugruppen() As Boolean Implements brileVo._FertigungsauftragSplitter.mitUnterbaugruppen
    Get
      Return Me._realObject.MitUnterbaugruppen
    End Get
    Set(ByVal Value As Boolean)
      Me._realObject.MitUnterbaugruppen = Value
    End Set
  End Property


  Public Sub Initialize(ByVal Man As OLSysIInterop90.Mandant, ByRef FaBelID As Integer, ByRef MitUnterbaugruppen As Boolean) Implements brileVo._FertigungsauftragSplitter.Initialize
    ' Man must be the Interop90 Mandant. FaBelID and MitUnterbaugruppen go to the constructor of
    ' the new splitter, which replaces the current one.
    Me._realObject = New belnetor.OfficeLine.Wawi.RENROZO.PPS.FertigungsauftragSplitter(DirectCast(Man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, FaBelID, MitUnterbaugruppen)
  End Sub

#End Region
End Class
