' Own package belnetor.OfficeLine.Wawi.RENROZO.Paletten: the pallet's NVE as SSCC-96 RFID tag (EPC
' tag data standard): header 0x31, filter (3 bits), partition (3 bits), company prefix and serial
' reference (extension digit + pallet number) in 58 bits split by the partition, 24 bits unallocated.
Imports System.Numerics
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared

Namespace belnetor.OfficeLine.Wawi.RENROZO.Paletten

    Public Class RFID

        Public Const HeaderSscc96 As Integer = &H31
        ''' <summary>The filter value written into the tag.</summary>
        Public Const FilterValue As Integer = 2

        ' partition -> (company prefix bits, digits)
        Private Shared ReadOnly PrefixBits As Integer() = {40, 37, 34, 30, 27, 24, 20}
        Private Shared ReadOnly PrefixDigits As Integer() = {12, 11, 10, 9, 8, 7, 6}

        ''' <summary>The tag of a pallet number (24 hex digits); "" and an error when the NVE cannot be built.</summary>
        Public Function GetRFID_SSCC96(mandant As Mandant, palId As Integer, errors As ApplicationStateInfo) As String
            Dim prefix = BasicFunctions.Betriebsnummer(mandant).ToString()
            If Not ValidateCompanyPrefix_SSCC96(prefix, errors) Then Return ""
            Dim nve = BasicFunctions.PalettenID2Versandeinheit(mandant, palId, 0)
            If nve = "" Then
                errors.AppendError(3003, "Versandeinheit zur Palette " & palId & " nicht bildbar")
                Return ""
            End If
            Dim p = Array.IndexOf(PrefixDigits, prefix.Length)
            Dim serial = nve.Substring(0, 1) & nve.Substring(1 + prefix.Length, NveSerialLength(prefix))
            Dim wert As BigInteger = HeaderSscc96
            wert = (wert << 3) Or FilterValue
            wert = (wert << 3) Or p
            wert = (wert << PrefixBits(p)) Or BigInteger.Parse(prefix)
            wert = (wert << (58 - PrefixBits(p))) Or BigInteger.Parse(serial)
            wert = wert << 24
            Return wert.ToString("X25").Substring(1)
        End Function

        Private Shared Function NveSerialLength(prefix As String) As Integer
            Return BasicFunctions.NveLaenge - 2 - prefix.Length
        End Function

        ''' <summary>Splits a tag into its fields (decimal digits; header as hex).</summary>
        Public Sub ParseRFID_SSCC96(tag As String, ByRef header As String, ByRef filterValue As String, ByRef partition As String, ByRef companyPrefix As String, ByRef serialNumber As String, ByRef unallocated As String, errors As ApplicationStateInfo)
            Dim wert As BigInteger
            If tag Is Nothing OrElse tag.Length <> 24 OrElse Not BigInteger.TryParse("0" & tag, Globalization.NumberStyles.HexNumber, Nothing, wert) Then
                errors.AppendError(3001, "Kein SSCC-96-Tag: " & tag)
                Return
            End If
            Dim h = CInt(wert >> 88)
            If h <> HeaderSscc96 Then
                errors.AppendError(3001, "Kein SSCC-96-Tag: " & tag)
                Return
            End If
            Dim p = CInt((wert >> 82) And 7)
            If p > 6 Then
                errors.AppendError(3002, "Ungültige Partition " & p)
                Return
            End If
            Dim serialBits = 58 - PrefixBits(p)
            header = h.ToString("X2")
            filterValue = CInt((wert >> 85) And 7).ToString()
            partition = p.ToString()
            companyPrefix = ((wert >> (24 + serialBits)) And ((BigInteger.One << PrefixBits(p)) - 1)).ToString().PadLeft(PrefixDigits(p), "0"c)
            serialNumber = ((wert >> 24) And ((BigInteger.One << serialBits) - 1)).ToString().PadLeft(17 - PrefixDigits(p), "0"c)
            unallocated = (wert And ((BigInteger.One << 24) - 1)).ToString()
        End Sub

        ''' <summary>A company prefix for SSCC-96 has 6 to 12 digits.</summary>
        Public Function ValidateCompanyPrefix_SSCC96(companyPrefix As String, errors As ApplicationStateInfo) As Boolean
            If Not String.IsNullOrEmpty(companyPrefix) AndAlso companyPrefix.All(Function(c) Char.IsDigit(c)) AndAlso PrefixDigits.Contains(companyPrefix.Length) Then Return True
            errors.AppendError(3000, "Betriebsnummer " & companyPrefix & " ist kein GS1-Präfix mit 6 bis 12 Stellen")
            Return False
        End Function

    End Class

End Namespace
