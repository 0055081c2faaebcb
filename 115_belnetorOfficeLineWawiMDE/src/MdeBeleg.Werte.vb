' MDE document: a new position, the head of a bill-of-materials component, and clearing, copying and comparing
' the recorded values of the document (with its positions).
Imports Sagede.OfficeLine.Shared

Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBeleg

        ''' <summary>A new empty position under the document, with the next position number; saved by its own Save.</summary>
        Public Function addPosition() As Object
            Dim nr = If(MdePositionenAll.Count = 0, 1, MdePositionenAll.Max(Function(x) x.MdeBelPosId) + 1)
            Dim p As New MdeBelegPosition With {.MdeBelPosId = nr, .PosIndex = nr, .MdePosReferenzen = New MdePosReferenzen(), .Errors = New ApplicationStateInfo()}
            p.SetParentMdeBeleg(Me)
            MdePositionen.Add(p)
            MdePositionenAll.Add(p)
            Return p
        End Function

        ''' <summary>The line of the document whose bill of materials holds the component; Nothing when none does.</summary>
        Public Function GetStuecklistenParentForItem(oMdePosSt As MdeBelegPosition) As Object
            Return MdePositionenAll.FirstOrDefault(Function(p) p.Stueckliste IsNot Nothing AndAlso p.Stueckliste.Contains(oMdePosSt))
        End Function

        ''' <summary>Releases the lock semaphore and the positions.</summary>
        Public Sub Dispose()
            If TypeOf Semaphore Is IDisposable Then CType(Semaphore, IDisposable).Dispose()
            Semaphore = Nothing
            For Each p In MdePositionenAll
                p.Dispose()
            Next
            MdePositionenAll.Clear()
            If MdePositionen IsNot Nothing Then MdePositionen.Clear()
        End Sub

        ''' <summary>Every settable property of the object back to its empty value.</summary>
        Friend Shared Sub Leeren(objekt As Object)
            For Each p In objekt.GetType().GetProperties().Where(Function(x) x.CanWrite AndAlso x.GetIndexParameters().Length = 0)
                p.SetValue(objekt, If(p.PropertyType.IsValueType, Activator.CreateInstance(p.PropertyType), Nothing))
            Next
        End Sub

        ''' <summary>All values back to empty; company, year and MDE type stay.</summary>
        Public Sub Clear()
            Dim man = Mandant, jahr = Belegjahr, kennzeichen = MdeBelegKennzeichen
            MdeBeleg.Leeren(Me)
            UserProperties = New Sagede.OfficeLine.Engine.UserDefinedFieldCollection()
            MdePositionenAll = New List(Of MdeBelegPosition)()
            Initialize(man, jahr, kennzeichen)
        End Sub

        ''' <summary>
        ''' The recorded values of the head; without onlyInfos also the keys and the state; with deepCopy the positions
        ''' too (copies under this document).
        ''' </summary>
        Public Sub CopyValues(sourceBeleg As MdeBeleg, deepCopy As Boolean, onlyInfos As Boolean)
            MdeBelegKennzeichen = sourceBeleg.MdeBelegKennzeichen
            MdeBelegArt = sourceBeleg.MdeBelegArt
            Belegkennzeichen = sourceBeleg.Belegkennzeichen
            Belegart = sourceBeleg.Belegart
            Empfaenger = sourceBeleg.Empfaenger
            EmpfaengerILN = sourceBeleg.EmpfaengerILN
            Belegdatum = sourceBeleg.Belegdatum
            MdeErfasser = sourceBeleg.MdeErfasser
            Referenznummer = sourceBeleg.Referenznummer
            ReferenzBelId = sourceBeleg.ReferenzBelId
            ReferenzTyp = sourceBeleg.ReferenzTyp
            Bestellnummer = sourceBeleg.Bestellnummer
            Memo = sourceBeleg.Memo
            Kostenstelle = sourceBeleg.Kostenstelle
            Kostentraeger = sourceBeleg.Kostentraeger
            Matchcode = sourceBeleg.Matchcode
            If Not onlyInfos Then
                MachineID = sourceBeleg.MachineID
                SessionId = sourceBeleg.SessionId
                MdeBelID = sourceBeleg.MdeBelID
                Belegjahr = sourceBeleg.Belegjahr
                InBearbeitung = sourceBeleg.InBearbeitung
                IstVerarbeitet = sourceBeleg.IstVerarbeitet
                IstBearbeitet = sourceBeleg.IstBearbeitet
                IstSollBeleg = sourceBeleg.IstSollBeleg
                IstSammelbeleg = sourceBeleg.IstSammelbeleg
            End If
            If Not deepCopy Then Return
            MdePositionen = New MdePositionen()
            MdePositionenAll = New List(Of MdeBelegPosition)()
            For Each quelle In sourceBeleg.MdePositionenAll
                Dim p As New MdeBelegPosition With {.Errors = New ApplicationStateInfo()}
                p.CopyValues(quelle, True, False)
                p.SetParentMdeBeleg(Me)
                MdePositionenAll.Add(p)
                If sourceBeleg.MdePositionen.Contains(quelle) Then MdePositionen.Add(p)
            Next
        End Sub

        ''' <summary>True when the recorded head values (those CopyValues copies with onlyInfos) and the positions in order are the same.</summary>
        Public Function Equal(beleg As MdeBeleg) As Boolean
            If beleg Is Nothing Then Return False
            If MdeBelegKennzeichen <> beleg.MdeBelegKennzeichen OrElse MdeBelegArt <> beleg.MdeBelegArt OrElse Belegkennzeichen <> beleg.Belegkennzeichen OrElse
               Belegart <> beleg.Belegart OrElse Empfaenger <> beleg.Empfaenger OrElse EmpfaengerILN <> beleg.EmpfaengerILN OrElse Belegdatum <> beleg.Belegdatum OrElse
               MdeErfasser <> beleg.MdeErfasser OrElse Referenznummer <> beleg.Referenznummer OrElse ReferenzBelId <> beleg.ReferenzBelId OrElse
               ReferenzTyp <> beleg.ReferenzTyp OrElse Bestellnummer <> beleg.Bestellnummer OrElse Memo <> beleg.Memo OrElse Kostenstelle <> beleg.Kostenstelle OrElse
               Kostentraeger <> beleg.Kostentraeger OrElse Matchcode <> beleg.Matchcode Then Return False
            Return MdePositionenAll.Count = beleg.MdePositionenAll.Count AndAlso MdePositionenAll.Zip(beleg.MdePositionenAll, Function(a, b) a.Equal(b)).All(Function(x) x)
        End Function

    End Class

End Namespace
