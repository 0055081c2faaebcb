/*
 * Exercises the recurring-document macros against MacroDatabase, which xUnit shares across all
 * tests of this class, so each test uses its own BelegID. Template writes a sales template row.
 * SetNextPrintDate calls the private template update by reflection and reads back the last date,
 * next date and output text. Intervall and First build parameter sets for the
 * CalculateNextBelegdatum and CalculateFirstBelegdatum methods. Run passes them to
 * MacroWorker.Execute by process name.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Reflection;
using System.Threading;
using belnetor.Sage100.Wawi.WiederBelege.RealTimeData.AppLibaryCall;
using belnetor.Sage100.Wawi.WiederBelege.RealTimeData.MacroProcesses;
using Sagede.OfficeLine.Wawi.Tools;
using Sagede.Shared.RealTimeData;
using Sagede.Shared.RealTimeData.Common;
using Xunit;

namespace WiederBelegeMacro.Tests
{
    /// <summary>
    /// The macro processes as the host runs them by name, the template update behind the licence
    /// check, and the licence check itself.
    /// </summary>
    public class MacroProcessTests : IClassFixture<MacroDatabase>
    {
        private readonly MacroDatabase _db;

        public MacroProcessTests(MacroDatabase db)
        {
            _db = db;
        }

        private void Template(int belId, int intervall, object next, string ende)
        {
            // Every template is a VFR row with output text 'alt' and with contract start and first
            // document date on the same day; passing DBNull for next leaves naechstesBelegdatum
            // empty.
            _db.Execute("WiederBelege", "INSERT INTO abaVkBelegeDatum (Mandant, BelegID, BelegArt, BelegDatum, IntervallIndex, Detail1, Periode, Vertragsbeginn, EndeDatum, naechstesBelegdatum, Ausgabetext) " +
                "VALUES (1, @p0, 'VFR', '2027-01-01', @p1, 1, 1, '2027-01-01', @p2, @p3, 'alt')", belId, intervall, ende, next);
        }

        /// <summary>The template update that follows a created document (the licence check guards its caller).</summary>
        private object[] SetNextPrintDate(int belId)
        {
            var process = new MacroProcessCreateBelege { Mandant = _db.Mandant };
            var culture = Thread.CurrentThread.CurrentCulture;
            // The output text comes out with German month names, such as Februar below, so German
            // culture is set for the call and the caller's culture is restored even when Invoke
            // throws.
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
            try
            {
                // The method is non-public and is found by name, so renaming it or changing its
                // four parameters breaks this lookup at run time.
                typeof(MacroProcessCreateBelege).GetMethod("SetNextPrintDate", BindingFlags.NonPublic | BindingFlags.Instance)
                    .Invoke(process, new object[] { _db.Mandant, new belnetor.OfficeLine.Wawi.WiederBelege.abaWiederBelege(), Erfassungsart.Verkauf, belId });
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = culture;
            }
            return _db.Row("SELECT letztesBelegdatum, naechstesBelegdatum, Ausgabetext FROM abaVkBelegeDatum WHERE Mandant = 1 AND BelegID = @p0", belId);
        }

        [Fact]
        public void TemplateMovesOnByItsInterval()
        {
            Template(1, 2, "2027-01-15", "2027-12-31");
            // IntervallIndex 2 with Detail1 1 steps by one month: the old next date becomes the
            // last date, the new next date is a month later, and the text names that month.
            Assert.Equal(new object[] { new DateTime(2027, 1, 15), new DateTime(2027, 2, 15), "Februar 2027" }, SetNextPrintDate(1));
            Template(2, 1, "2027-01-04", "2027-12-31");
            // IntervallIndex 1 steps by one week: the next date moves seven days on and the text
            // is the calendar week, KW 2.
            Assert.Equal(new object[] { new DateTime(2027, 1, 4), new DateTime(2027, 1, 11), "KW 2" }, SetNextPrintDate(2));
        }

        [Fact]
        public void TemplateWithoutNextDateStartsAtItsFirstDate()
        {
            Template(4, 2, DBNull.Value, "2027-12-31");
            // With no next date, the last date stays empty, the next date becomes the template's
            // first day and the text names its month.
            Assert.Equal(new object[] { DBNull.Value, new DateTime(2027, 1, 1), "Januar 2027" }, SetNextPrintDate(4));
        }

        [Fact]
        public void TemplatePastItsEndDateHasNoNextDate()
        {
            Template(3, 2, "2027-01-15", "2027-02-10");
            // Another month would pass the end date, so the next date is cleared and the text
            // emptied, while the last date still moves on.
            Assert.Equal(new object[] { new DateTime(2027, 1, 15), DBNull.Value, "" }, SetNextPrintDate(3));
        }

        private static NamedParameters Intervall(DateTime last, DateTime? next, DateTime dateEnd)
        {
            var p = new NamedParameters();
            p.Add("_Method", "CalculateNextBelegdatum");
            p.Add("_Erfassungsart", (int)Erfassungsart.Verkauf);
            p.Add("_BelID", 50);
            p.Add("_LastBelegdatum", last);
            p.Add("_IntervallIndex", 2);
            p.Add("_Detail1", 1);
            p.Add("_Detail2", 0);
            p.Add("_Detail3", 0);
            p.Add("_Vertragsbeginn", new DateTime(2027, 1, 1));
            p.Add("_Vertragsende", new DateTime(2027, 12, 31));
            p.Add("_EndeDatum", dateEnd);
            p.Add("_Zeitperiode", 1);
            p.Add("_Ausgabetext", "Januar 2027");
            // An absent next date is passed as an empty string, not as null.
            p.Add("_NextBelegdatum", next.HasValue ? (object)next.Value : "");
            p.Add("_IstAutoBelegtext", true);
            p.Add("_DateEnd", dateEnd);
            return p;
        }

        private NamedParameters Run(string name, NamedParameters parameters, out bool cancel, out string message)
        {
            cancel = false;
            message = "";
            // cancel and message start cleared, so the asserts see only what the macro sets.
            return MacroWorker.Execute(_db.Mandant, name, parameters, ref cancel, ref message);
        }

        [Fact]
        public void NextDatePastTheEndDateIsDropped()
        {
            var kept = Run("MacroProcessIntervall", Intervall(new DateTime(2027, 1, 15), new DateTime(2027, 2, 15), new DateTime(2027, 2, 15)), out bool cancel, out _);
            Assert.False(cancel);
            // The next date comes back as text and is parsed; it equals the end date and is kept,
            // so the end date itself is allowed.
            Assert.Equal(new DateTime(2027, 2, 15), DateTime.Parse((string)kept.TryGetItem("_NextBelegdatum").Value));
            Assert.Equal("Januar 2027", kept.TryGetItem("_Ausgabetext").Value);

            var dropped = Run("MacroProcessIntervall", Intervall(new DateTime(2027, 1, 15), new DateTime(2027, 2, 15), new DateTime(2027, 2, 14)), out _, out _);
            // With the end date one day earlier, the same next date lies past it, and both the
            // next date and the text are emptied.
            Assert.Equal("", dropped.TryGetItem("_NextBelegdatum").Value);
            Assert.Equal("", dropped.TryGetItem("_Ausgabetext").Value);
        }

        [Fact]
        public void NewNextDateIsRefusedByTheLicenceCheck()
        {
            var result = Run("MacroProcessIntervall", Intervall(new DateTime(2027, 1, 15), null, new DateTime(2027, 12, 31)), out bool cancel, out _);
            Assert.False(cancel);
            // Without a given next date, the result stays empty and the macro does not cancel.
            Assert.Equal("", result.TryGetItem("_NextBelegdatum").Value);
        }

        private static NamedParameters First(int belId)
        {
            var p = new NamedParameters();
            p.Add("_Method", "CalculateFirstBelegdatum");
            p.Add("_Erfassungsart", (int)Erfassungsart.Verkauf);
            p.Add("_BelID", belId);
            p.Add("_Belegdatum", new DateTime(2027, 1, 1));
            p.Add("_LastBelegdatum", "");
            p.Add("_IntervallIndex", 2);
            p.Add("_Detail1", 1);
            p.Add("_Detail2", 0);
            p.Add("_Detail3", 0);
            p.Add("_Vertragsbeginn", new DateTime(2027, 1, 1));
            p.Add("_Vertragsende", new DateTime(2027, 12, 31));
            p.Add("_EndeDatum", new DateTime(2027, 12, 31));
            p.Add("_Zeitperiode", 1);
            p.Add("_Ausgabetext", "Januar 2027");
            p.Add("_Standardtext", "");
            p.Add("_NextBelegdatum", new DateTime(2027, 1, 15));
            p.Add("_IstAutoBelegtext", true);
            return p;
        }

        [Fact]
        public void FirstDateIsKeptForAnUnchangedTemplateAndRefusedForANewOne()
        {
            // Templates other than outgoing invoices are looked up in the purchase table.
            _db.Execute("WiederBelege", "INSERT INTO abaEkBelegeDatum (Mandant, BelegID, BelegArt, BelegDatum, IntervallIndex, Detail1, Periode, Standardtext) VALUES (1, 70, 'EBE', '2027-01-01', 2, 1, 1, '')");
            // BelegID 70 has a row in abaEkBelegeDatum, so the given next date and text come back
            // unchanged.
            var kept = Run("MacroProcessIntervall", First(70), out _, out _);
            Assert.Equal(new DateTime(2027, 1, 15), DateTime.Parse((string)kept.TryGetItem("_NextBelegdatum").Value));
            Assert.Equal("Januar 2027", kept.TryGetItem("_Ausgabetext").Value);

            // BelegID 71 has no template row; both values are emptied, again without cancel.
            var refused = Run("MacroProcessIntervall", First(71), out bool cancel, out _);
            Assert.False(cancel);
            Assert.Equal("", refused.TryGetItem("_NextBelegdatum").Value);
            Assert.Equal("", refused.TryGetItem("_Ausgabetext").Value);
        }

        [Fact]
        public void CreateBelegeIsRefusedByTheLicenceCheck()
        {
            Template(60, 2, "2027-01-15", "2027-12-31");
            var p = new NamedParameters();
            p.Add("_Erfassungsart", (int)Erfassungsart.Verkauf);
            p.Add("_DatumBelegerstellung", "");
            p.Add("_JobID", 0);
            p.Add("_BelID", 60);

            var result = Run("MacroProcessCreateBelege", p, out bool cancel, out string message);

            // Unlike the interval process, document creation sets cancel and explains why in the
            // message.
            Assert.True(cancel);
            Assert.Contains("Für die Anwendung 'wiederkehrende Belege'", message);
            Assert.Contains("keine gültige Lizenz", message);
            Assert.NotEqual("0", result.TryGetItem("_JobID").Value);
            // The template row is untouched: no last date, the same next date and the text 'alt'
            // from Template.
            Assert.Equal(new object[] { DBNull.Value, new DateTime(2027, 1, 15), "alt" },
                _db.Row("SELECT letztesBelegdatum, naechstesBelegdatum, Ausgabetext FROM abaVkBelegeDatum WHERE Mandant = 1 AND BelegID = 60"));
        }

        [Fact]
        public void LicenceCheckCancelsTheMacro()
        {
            var tempVars = new Dictionary<string, object>();
            // The call returns an empty string and reports the refusal only through _Canceled in
            // the variables it is given.
            Assert.Equal("", new AppLibraryCallSecurity().Invoke(_db.Mandant, "SecurityLicenseIsValid", tempVars));
            Assert.Equal(true, tempVars["_Canceled"]);
        }
    }
}
