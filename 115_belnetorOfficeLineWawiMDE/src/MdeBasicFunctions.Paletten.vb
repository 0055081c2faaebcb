' The pallet engine (belnetor.OfficeLine.Wawi.RENROZO.Paletten) is an add-in the MDE engine loads by name, as it
' creates its picking document and pallet manager: with it present, pallets of document lines and stock bookings
' and the document kinds that enter pallets come from it.
Imports System.Reflection
Imports Sagede.OfficeLine.Engine

Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBasicFunctions

        Private Const PalettenEngine As String = "belnetor.OfficeLine.Wawi.RENROZO.Paletten"

        ''' <summary>The add-in's assembly, loaded or found by name; Nothing when it is not installed.</summary>
        Private Shared Function Bibliothek(name As String) As Assembly
            If name.EndsWith(".dll", StringComparison.OrdinalIgnoreCase) Then name = name.Substring(0, name.Length - 4)
            Dim asm = AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(Function(a) String.Equals(a.GetName().Name, name, StringComparison.OrdinalIgnoreCase))
            If asm IsNot Nothing Then Return asm
            Try
                Return Assembly.Load(name)
            Catch ex As IO.IOException
                Return Nothing
            End Try
        End Function

        Public Function AddInExist(oMan As Mandant, sLibrary As String) As Boolean
            Return Not String.IsNullOrEmpty(sLibrary) AndAlso Bibliothek(sLibrary) IsNot Nothing
        End Function

        ''' <summary>True when the pallet and batch add-in is installed.</summary>
        Public Shared Function HatRENROZO() As Boolean
            Return Bibliothek(PalettenEngine) IsNot Nothing
        End Function

        Private Shared Function PalettenGet(man As Mandant, referenz As Object) As Object
            If Not HatRENROZO() Then Return Nothing
            Return Bibliothek(PalettenEngine).GetType(PalettenEngine & ".PalettenDataProvider", True).InvokeMember("GetPaletten",
                BindingFlags.InvokeMethod Or BindingFlags.Public Or BindingFlags.Static, Nothing, Nothing, {man, referenz})
        End Function

        ''' <summary>The pallets the document line moved (the pallet engine's collection); Nothing without the add-in.</summary>
        Public Shared Function PosGetPaletten(man As Mandant, pos As Sagede.OfficeLine.Wawi.BelegEngine.BelegPosition) As Object
            Return PalettenGet(man, pos)
        End Function

        ''' <summary>The pallets the stock booking moved; Nothing without the add-in.</summary>
        Public Shared Function LagerPlatzBuchungGetPaletten(man As Mandant, buchung As belnetor.OfficeLine.Integration.belnetorLagerplatzBuchung) As Object
            Return PalettenGet(man, buchung)
        End Function

        Public Shared Function BelegartMitPalettenErfassung(man As Mandant, beleg As Sagede.OfficeLine.Wawi.BelegEngine.Beleg) As Boolean
            Return MitPalettenErfassung(man, beleg.Kennzeichen, beleg.Erfassungsart)
        End Function

        ''' <summary>Whether documents of the ERP kind enter pallets; False without the add-in.</summary>
        Public Shared Function BelegartMitPalettenErfassung2(man As Mandant, belegkennzeichen As String) As Boolean
            Dim art = If(New MdeBasicFunctions().AbfBelegartEK(man, belegkennzeichen), OLAbfITool90.AbfErfassungsart.olEinkauf, OLAbfITool90.AbfErfassungsart.olVerkauf)
            Return MitPalettenErfassung(man, belegkennzeichen, art)
        End Function

        Private Shared Function MitPalettenErfassung(man As Mandant, belegkennzeichen As String, erfassungsart As Object) As Boolean
            If Not HatRENROZO() Then Return False
            Dim funktionen = belnetor.OfficeLine.Integration.ObjectFactory.Create(PalettenEngine & ", " & PalettenEngine & ".BasicFunctions")
            Return CBool(funktionen.BelegartMitPalettenErfassung(man, belegkennzeichen, erfassungsart))
        End Function

    End Class

End Namespace
