' MDE document: its recipient set from what the handheld took (051's recipient dialog): an account of the
' kind the document type selects, a transaction number or "production order/account".
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBeleg

        ''' <summary>
        ''' An account (SetKonto), else a number of a transaction of the document's side whose account is taken, else
        ''' "production order/account" (the order goes to FaBelID). False (and an error) when no account results.
        ''' </summary>
        Public Function SetEmpfaenger(empfaenger As String) As Boolean
            empfaenger = If(empfaenger, "").Trim()
            Dim teile = empfaenger.Split("/"c), auftrag, vorID As Integer
            If teile.Length = 2 AndAlso Integer.TryParse(teile(0), auftrag) AndAlso Integer.TryParse(teile(1), Nothing) Then
                FaBelID = auftrag
                Return SetKonto(teile(1))
            End If
            If KontoLesen(MdeBasicFunctions.KonvertMdeKonto(Mandant, empfaenger, False)) Is Nothing AndAlso Integer.TryParse(empfaenger, vorID) Then
                Dim kto = If(IstEK(), MdeBasicFunctions.VorgangEkGetEmpfaenger(Mandant, vorID), MdeBasicFunctions.VorgangVkGetEmpfaenger(Mandant, vorID))
                If kto <> "" Then
                    VorgangID = vorID
                    Return SetKonto(kto)
                End If
            End If
            Return SetKonto(empfaenger)
        End Function

        ''' <summary>
        ''' The account (in the MDE format, KonvertMdeKonto) as the recipient with its matchcode: a supplier account for
        ''' purchase types, a customer account for the others, as 051 selects them. False (and an error) when there is no
        ''' such account or it is blocked.
        ''' </summary>
        Public Function SetKonto(empfaenger As String) As Boolean
            Dim kto = MdeBasicFunctions.KonvertMdeKonto(Mandant, empfaenger, False)
            Dim konto = KontoLesen(kto)
            If konto Is Nothing Then
                Errors.AppendError(3, "Konto " & empfaenger & " nicht vorhanden")
                Return False
            End If
            If konto.Item2 Then
                Errors.AppendError(4, "Konto " & kto & " ist gesperrt")
                Return False
            End If
            Me.Empfaenger = kto
            Matchcode = konto.Item1
            Return True
        End Function

        Private Function IstEK() As Boolean
            Return MdeBelegarten.MdeBelegartIstEK(Mandant, MdeBelegKennzeichen)
        End Function

        ''' <summary>Matchcode and blocked flag of the account of the document's kind; Nothing when there is none.</summary>
        Private Function KontoLesen(kto As String) As Tuple(Of String, Boolean)
            Dim cmd = Mandant.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT Matchcode, IstGesperrt FROM KHKKontokorrent WHERE Mandant = @Mandant AND Kto = @Kto AND KtoArt = @Art")
            cmd.AppendInParameter("Mandant", GetType(Short), Mandant.Id)
            cmd.AppendInParameter("Kto", GetType(String), kto)
            cmd.AppendInParameter("Art", GetType(String), If(IstEK(), "K", "D"))
            Using r = cmd.ExecuteReader()
                If Not r.Read() Then Return Nothing
                Return Tuple.Create(Text(r, "Matchcode"), r.GetInt16("IstGesperrt") <> 0)
            End Using
        End Function

    End Class

End Namespace
