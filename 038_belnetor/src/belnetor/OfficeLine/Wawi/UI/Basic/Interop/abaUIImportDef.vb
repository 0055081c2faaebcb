' Exposes an import definition to COM callers by forwarding each property and method to a wrapped
' UiImportDefinition. That object holds the separators, decimal sign, character conversions,
' MdeBelegart values, options and column collection. String inputs pass through
' COMInteropHelper.HandleString before they reach the wrapped object, while getters return the
' wrapped values unchanged. Interop arguments are unwrapped with GetRealObject, and the error and
' column collections are wrapped in new interop objects on each read. Initialize binds the
' definition to a Mandant and a program ID, and Load, Save, SaveColumn and DeleteColumns are
' forwarded as they are.
Imports System.Runtime.InteropServices
Imports Sagede.OfficeLine.Interop90
Imports Sagede.Core.Tools

Imports belnetor.OfficeLine.Shared
Imports belnetor.OfficeLine.Wawi.UI.Basic.BusinessLogic

Namespace belnetor.OfficeLine.Wawi.UI.Basic.Interop
    ''' <summary>
    ''' Diese Klasse dient zur Abwicklung des Imports
    ''' </summary>
    <ProgId("drareLia.abaUIImportDef")>
    <ComDefaultInterface(GetType(drareLia._abaUIImportDef))>
    <Guid("c675a3b0-5a13-4a38-bd9f-7d76fcfe96a6")>
    <ClassInterface(ClassInterfaceType.None)>
    Public Class abaUIImportDef
        Implements drareLia.abaUIImportDef

#Region " Internal Fields and Properties "

        ''' <summary>
        ''' Every member reads or writes this object, and GetRealObject exposes it so that other
        ''' wrappers, such as FileImporter.Initialize, can pass on the real definition instead of
        ''' the COM wrapper.
        ''' </summary>
        Private _realObject As UiImportDefinition

        ''' <summary>
        ''' COM activation by ProgId uses this parameterless constructor, so the wrapper starts with
        ''' a fresh UiImportDefinition.
        ''' </summary>
        Public Sub New()
            _realObject = New UiImportDefinition
        End Sub

        ''' <summary>
        ''' Used when a business object already exists, as in FileImporter.oImportDef; the wrapper
        ''' stores the given reference instead of creating its own definition.
        ''' </summary>
        Public Sub New(ByVal realObject As UiImportDefinition)
            _realObject = realObject
        End Sub

        Public Function GetRealObject() As UiImportDefinition
            Return _realObject
        End Function

#End Region

#Region "Properties"

#Region "Public Properties"

        Property bHasColumnTitles() As Boolean Implements drareLia.abaUIImportDef.bHasColumnTitles
            Get
                Return _realObject.HasColumnTitles
            End Get
            Set(ByVal Value As Boolean)
                _realObject.HasColumnTitles = Value
            End Set
        End Property

        ''' <summary>
        ''' The definition name passes through HandleString first, and the Boolean is whatever the
        ''' wrapped Load returns.
        ''' </summary>
        Function bLoad(ByVal sDefinition As String) As Boolean Implements drareLia.abaUIImportDef.bLoad
            Call COMInteropHelper.HandleString(sDefinition)

            Return _realObject.Load(sDefinition)
        End Function

        Public Property bOem2Ansi() As Boolean Implements drareLia.abaUIImportDef.bOem2Ansi
            Get
                Return _realObject.Oem2Ansi
            End Get
            Set(ByVal Value As Boolean)
                _realObject.Oem2Ansi = Value
            End Set
        End Property

        Public Property bUtf8ToAnsi() As Boolean Implements drareLia.abaUIImportDef.bUtf8ToAnsi
            Get
                Return _realObject.Utf8ToAnsi
            End Get
            Set(ByVal Value As Boolean)
                _realObject.Utf8ToAnsi = Value
            End Set
        End Property

        Function bSave() As Boolean Implements drareLia.abaUIImportDef.bSave
            Return _realObject.Save
        End Function

        ''' <summary>
        ''' The column must be an abaUIImportDefCol from this namespace, because the CType to that
        ''' class fails for any other COM implementation of the interface.
        ''' </summary>
        Function bSaveColumn(ByVal oImportDefCol As drareLia.abaUIImportDefCol) As Boolean _
                                              Implements drareLia.abaUIImportDef.bSaveColumn
            Return _realObject.SaveColumn(CType(oImportDefCol, Interop.abaUIImportDefCol).GetRealObject)
        End Function

        Sub DeleteColumns() Implements drareLia.abaUIImportDef.DeleteColumns
            _realObject.DeleteColumns()
        End Sub

        Sub Dispose() Implements drareLia.abaUIImportDef.Dispose
            _realObject.Dispose()
        End Sub

        ''' <summary>
        ''' oMan must be the interop Mandant class for the cast to work, while oErrors may be
        ''' Nothing, which is why the call is split into two branches.
        ''' </summary>
        Sub Initialize(ByVal oMan As OLSysIInterop90.Mandant, ByVal lProgrammID As drareLia.SECURITY_APPS,
                       ByVal oErrors As OLSysIInterop90.ErrorCollection) _
                                              Implements drareLia.abaUIImportDef.Initialize
            ' Without this branch, a Nothing oErrors would reach GetRealObject through a null
            ' reference and throw NullReferenceException.
            If oErrors Is Nothing Then
                ' The typed Nothing gives the third argument the static type ApplicationStateInfo,
                ' which fixes the Initialize signature the call binds to even though no object is
                ' passed.
                Call _realObject.Initialize(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject,
                                            lProgrammID,
                                            CType(Nothing, Sagede.OfficeLine.Shared.ApplicationStateInfo))
            Else
                Call _realObject.Initialize(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject,
                                            lProgrammID,
                                            CType(oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject)
            End If
        End Sub

        ReadOnly Property lProgrammID() As drareLia.SECURITY_APPS _
                                              Implements drareLia.abaUIImportDef.lProgrammID
            Get
                Return _realObject.ProgrammId
            End Get
        End Property

        ''' <summary>
        ''' This property is kept apart from sColumnSeparator: each forwards to its own member of
        ''' the wrapped definition, and neither setter here updates the other.
        ''' </summary>
        Property nColumnSeparatorCode() As Short Implements drareLia.abaUIImportDef.nColumnSeparatorCode
            Get
                Return _realObject.ColumnSeparatorCode
            End Get
            Set(ByVal Value As Short)
                _realObject.ColumnSeparatorCode = Value
            End Set
        End Property

        Property nFormat() As Short Implements drareLia.abaUIImportDef.nFormat
            Get
                Return _realObject.Format
            End Get
            Set(ByVal Value As Short)
                _realObject.Format = Value
            End Set
        End Property

        Property nTextSeparatorCode() As Short Implements drareLia.abaUIImportDef.nTextSeparatorCode
            Get
                Return _realObject.TextSeparatorCode
            End Get
            Set(ByVal Value As Short)
                _realObject.TextSeparatorCode = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns Nothing rather than an empty wrapper when the definition has no error
        ''' collection; otherwise each read creates a new ErrorCollection wrapper around the current
        ''' Errors value.
        ''' </summary>
        ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection _
                                              Implements drareLia.abaUIImportDef.oErrors
            Get
                If _realObject.Errors Is Nothing Then
                    Return Nothing
                Else
                    Return New Sagede.OfficeLine.Interop90.ErrorCollection(_realObject.Errors)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Gibt das Spaltentrennzeichen an.
        ''' </summary>
        ''' <value>Das Spaltentrennzeichen</value>
        Public Property sColumnSeparator() As String Implements drareLia.abaUIImportDef.sColumnSeparator
            Get
                Return _realObject.ColumnSeparator
            End Get
            Set(ByVal Value As String)
                Call COMInteropHelper.HandleString(Value)

                _realObject.ColumnSeparator = Value
            End Set
        End Property

        Property sDecimalSign() As String Implements drareLia.abaUIImportDef.sDecimalSign
            Get
                Return _realObject.DecimalSign
            End Get
            Set(ByVal Value As String)
                Call COMInteropHelper.HandleString(Value)

                _realObject.DecimalSign = Value
            End Set
        End Property

        Property sDefinitionName() As String Implements drareLia.abaUIImportDef.sDefinitionName
            Get
                Return _realObject.DefinitionName
            End Get
            Set(ByVal Value As String)
                Call COMInteropHelper.HandleString(Value)

                _realObject.DefinitionName = Value
            End Set
        End Property

        ''' <summary>
        ''' Gibt das Textbegrenzerzeichen an.
        ''' </summary>
        ''' <value>Der Wert kann folgendermaßen gesetzt werden: Höchstens ein Zeichen.</value>
        Public Property sTextSeparator() As String Implements drareLia.abaUIImportDef.sTextSeparator
            Get
                Return _realObject.TextSeparator
            End Get
            Set(ByVal Value As String)
                Call COMInteropHelper.HandleString(Value)

                _realObject.TextSeparator = Value
            End Set
        End Property

        ''' <summary>
        ''' There is no Nothing check here, and each read wraps SpaltenCollection in a new
        ''' abaUIImportDefCols, so two reads from COM give two different wrapper objects.
        ''' </summary>
        ReadOnly Property oSpaltenCollection() As drareLia.abaUIImportDefCols _
                                              Implements drareLia.abaUIImportDef.oSpaltenCollection
            Get
                Return New abaUIImportDefCols(_realObject.SpaltenCollection)
            End Get
        End Property

        ''' <summary>
        ''' Both names pass through HandleString before the wrapped PrepareUserDefinedFields decides
        ''' the result.
        ''' </summary>
        Public Function bPrepareUserDefinedFields(ByVal importTableName As String, ByVal userClassName As String) _
                                              As Boolean Implements drareLia.abaUIImportDef.bPrepareUserDefinedFields
            Call COMInteropHelper.HandleString(importTableName)
            Call COMInteropHelper.HandleString(userClassName)

            Return _realObject.PrepareUserDefinedFields(importTableName, userClassName)
        End Function

        ''' <summary>
        ''' The three MdeBelegArt properties follow the same pattern: HandleString on write and a
        ''' plain read.
        ''' </summary>
        Property sMdeBelegArtNegative() As String Implements drareLia.abaUIImportDef.sMdeBelegArtNegative
            Get
                Return _realObject.MdeBelegartNegative
            End Get
            Set(ByVal Value As String)
                Call COMInteropHelper.HandleString(Value)

                _realObject.MdeBelegartNegative = Value
            End Set
        End Property

        Property sMdeBelegArtPositive() As String Implements drareLia.abaUIImportDef.sMdeBelegArtPositive
            Get
                Return _realObject.MdeBelegartPositive
            End Get
            Set(ByVal Value As String)
                Call COMInteropHelper.HandleString(Value)

                _realObject.MdeBelegartPositive = Value
            End Set
        End Property

        Property sMdeBelegArtUmbuchung() As String Implements drareLia.abaUIImportDef.sMdeBelegArtUmbuchung
            Get
                Return _realObject.MdeBelegartUmbuchung
            End Get
            Set(ByVal Value As String)
                Call COMInteropHelper.HandleString(Value)

                _realObject.MdeBelegartUmbuchung = Value
            End Set
        End Property

        Property sOptions() As String Implements drareLia.abaUIImportDef.sOptions
            Get
                Return _realObject.Options
            End Get
            Set(ByVal Value As String)
                Call COMInteropHelper.HandleString(Value)

                _realObject.Options = Value
            End Set
        End Property

#End Region

#End Region

#Region "Public Functions"

        ''' <summary>
        ''' Only string options get special treatment; every other value reaches the wrapped
        ''' SetOptionValue exactly as the COM variant arrived.
        ''' </summary>
        Sub SetOptionValue(ByVal sOption As String, ByVal vntValue As Object, ByVal lType As drareLia.VisualBasicType) _
                                              Implements drareLia.abaUIImportDef.SetOptionValue
            Call COMInteropHelper.HandleString(sOption)

            ' Both conditions must hold. With lType String and vntValue "ABC", the value goes
            ' through ConversionHelper.ToString and HandleString. With lType String and the
            ' Integer 5, the Else branch passes 5 unchanged. AndAlso evaluates GetType only when
            ' lType is String, so Nothing with another lType reaches the Else branch, while
            ' Nothing with lType String throws NullReferenceException.
            If lType = drareLia.VisualBasicType.String AndAlso vntValue.GetType.UnderlyingSystemType Is GetType(String) Then
                Dim sTemp As String = String.Empty

                ' The converted string, not vntValue, is what HandleString and the wrapped
                ' SetOptionValue receive.
                sTemp = ConversionHelper.ToString(vntValue)

                Call COMInteropHelper.HandleString(sTemp)

                Call _realObject.SetOptionValue(sOption, sTemp, lType)
            Else
                Call _realObject.SetOptionValue(sOption, vntValue, lType)
            End If
        End Sub

        ''' <summary>
        ''' The option name goes through HandleString as in SetOptionValue, and the result is
        ''' returned as the wrapped GetOptionValue gives it, with no conversion for COM.
        ''' </summary>
        Function vntGetOptionValue(ByVal sOption As String) As Object Implements drareLia.abaUIImportDef.vntGetOptionValue
            Call COMInteropHelper.HandleString(sOption)

            Return _realObject.GetOptionValue(sOption)
        End Function

#End Region

    End Class
End Namespace
