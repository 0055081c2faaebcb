using Newtonsoft.Json;
using System;
using System.Linq;
using belnetor.GeplanteAufgaben.Notification;
using belnetor.GeplanteAufgaben.Extensibility;
using belnetor.Sage100.Integration;

namespace belnetor.GeplanteAufgaben {

	public enum PrioritaetEnum {
		Normal,
		High,
		VeryHigh,
	}

	public class Task {

		/// <summary>
		/// Rootobjekt zur Sammlung der Konfig-Object
		/// </summary>
		/// <param name="connectionName"></param>
		/// <param name="mandant"></param>
		/// <param name="name"></param>
		/// <returns></returns>
		public static string GetCollectionKey(string connectionName, Int16 mandant, string name) {
			// Builds the key as connection, mandant and name joined by "||", e.g.
			// "Main||1||Backup"; a connection name that itself contains "||" could make two
			// different jobs share a key.
			return string.Format("{0}||{1}||{2}", connectionName, mandant, name);
		}

		/// <summary>
		/// Bezeichung der Verbindungsnamen
		/// </summary>
		public string ConnectionName { get; set; }
		/// <summary>
		/// Eindeutiger Name der geplanten Aufgabe
		/// </summary>
		public string Name { get; set; }
		/// <summary>
		/// Mandantennummer
		/// </summary>
		public Int16 Mandant { get; set; }
		/// <summary>
		/// Beschriftung der geplanten Aufgabe
		/// </summary>
		public string Bezeichnung { get; set; }
		/// <summary>
		/// Aufgabennamen mit deren Parametern
		/// </summary>
		public string Handler { get; set; }
		
		/// <summary>
		/// Instanz des Handler Objektes
		/// </summary>

		[JsonIgnore]
		public ITaskHandler HandlerObject { get; set; }
		
		/// <summary>
		/// Parameter des auszuführenden Prozesses
		/// </summary>
		public string Parameter { get; set; }

		/// <summary>
		/// Zielmandantenzugehörigkeit des auszuführenden Prozesses
		/// </summary>
		public MandantModeEnum MandantModus { get; set; }

		public LicenseModeEnum LizenzModus { get; set; }

		public int TriggerType { get; set; }
		[JsonIgnore]
		public string TriggerMonat { get; set; }
		[JsonIgnore]
		public string TriggerWoche { get; set; }
		[JsonIgnore]
		public string TriggerTag { get; set; }
		public int TriggerTagType { get; set; }

		public decimal TriggerMinute { get; set; }

		public DateTime? StartDatum { get; set; }
		public DateTime? EndExecutionPeriodTime { get; set; }

		/// <summary>
		/// Letzte Ausführung als Zeitstempel
		/// </summary>
		public DateTime? LetzteAusfuerung { get; set; }

		/// <summary>
		/// Dauer der letzten Ausführung
		/// </summary>
		public int Dauer { get; set; }

		/// <summary>
		/// Executionstatus
		/// </summary>
		public ExecutionStatusEnum Status { get; set; }

		/// <summary>
		/// Stays MinValue until CalculateExecutionDate runs, so NextExecutionDate reads as long
		/// overdue before the first calculation.
		/// </summary>
		private DateTime _nextExecutionDate = DateTime.MinValue;

		/// <summary>
		/// Status der Verarbeitungsstrasse
		/// </summary>
		internal ExecutionStatusEnum StatusPipeline { get; set; }
	
		/// <summary>
		/// Kurzerläuterung, Fehler und dergleichen
		/// </summary>
		public string Memo { get; set; }

		/// <summary>
		/// Aktivierung des Jobs
		/// </summary>
		public bool IstAktiv { get; set; }

		/// <summary>
		/// Priorität
		/// </summary>
		public PrioritaetEnum Prioritaet { get; set; }

		/// <summary>
		/// Saldo, ein all Null der erfoglreichen Ausführung; und in Null fehlgeschlagene Ausführung
		/// </summary>
		public short DeaktivierungAbwaertszaehler { get; set; }

		/// <summary>
		/// Values of zero or below fall back to 600000 ms (ten minutes) in the getter, so the
		/// timeout is never zero or negative when read.
		/// </summary>
		private int _processingTimeout;
		public int Verarbeitungszeitueberschreitung { 
			get {
				if (_processingTimeout <= 0) {
					_processingTimeout = 600000;
				}
				return _processingTimeout;
			} 
			set {
				_processingTimeout = value;
			}
		}

		/// <summary>
		/// Built lazily from the stored Trigger* properties on first read; after changing those
		/// properties, call Properties2Trigger to rebuild it, because a config already built is not
		/// refreshed.
		/// </summary>
		private TriggerConfig _triggerCnfig;
		/// <summary>
		/// Triggerkonfiguration
		/// </summary>
		public TriggerConfig TriggerConfig
		{
			get
			{
				if (_triggerCnfig == null)
				{
					Properties2Trigger();
				}
				return _triggerCnfig;
			}
			set
			{
				_triggerCnfig = value;
			}
		}

		/// <summary>
		/// Fehlerausführung, welche den Abbruch der Jobausführung zu einem bestimmten Zählerstand verursacht
		/// Dieser Zähler wird zurückgesetzt wenn der Fehler behoben wird
		/// </summary>
		public int FailureCounter { get; private set; }

		/// <summary>
		/// Berechnetes Ausführungsdatum
		/// </summary>
		public DateTime NextExecutionDate { get { return _nextExecutionDate; } }
		
		/// <summary>
		/// Berechnet das Ausführungsdatum des Prozess anhand der Konfiguration x = f(n).
		/// </summary>
		public void CalculateExecutionDate()
		{
			// A job that never ran gets a last run one year back, so the first calculated date
			// already lies in the past and the job becomes due at once.
			if (!LetzteAusfuerung.HasValue)
			{
                // Adds the local UTC offset in hours to the local time, e.g. with an offset of +2
                // h, 10:00 becomes 12:00 a year earlier.
                LetzteAusfuerung = DateTime.Now.AddYears(-1).AddHours(TimeZone.CurrentTimeZone.GetUtcOffset(DateTime.Now).TotalHours);
			}

			_nextExecutionDate = this.TriggerConfig.GetNextExecutionDate(LetzteAusfuerung.Value);
		}
		
		/// <summary>
		/// Erhöht Fehlerzähler bei Ausfürhrung des Prozesses, deaktiviert den Job sobal der Schwellwert erreicht ist. Inaktivierung - Memo.
		/// </summary>
		public void IncrementFailureCounter()
		{
			// FailureCounter has no public setter and is not reset here; only ResetFailureCounter
			// clears it.
			this.FailureCounter = this.FailureCounter + 1;
			this.Status = ExecutionStatusEnum.Error;
			
			// With DeaktivierungAbwaertszaehler at 0 or below, the first failure already
			// deactivates the job.
			if (this.FailureCounter >= this.DeaktivierungAbwaertszaehler)
			{
				this.IstAktiv = false;
				this.Memo += " Deaktivated!";

				// Runs on every failure that stays at or above the threshold, so a job that keeps
				// failing sends another mail each time.
				EmailNotification.NotifyDeactivation(this);
			}
		}

		/// <summary>
		/// Setzt den Fehlerzähler nullstellend, sobald der Job erfolgreich ausgführt wurde.
		/// </summary>
		public void ResetFailureCounter()
		{
			this.FailureCounter = 0;
		}

		/// <summary>
		/// Überträgt die Triggerkonfiguration in Properties für de Datenabbild.
		/// </summary>
		public void Trigger2Properties()
		{
			this.TriggerType = (int)this.TriggerConfig.TriggerType;
			this.TriggerTagType = (int)this.TriggerConfig.TriggerDayType;
			this.TriggerMinute = this.TriggerConfig.TriggerMinute;

			// Lists are stored as comma-separated text without duplicates, e.g. months 1,1,3
			// become "1,3"; Properties2Trigger parses them back.
			this.TriggerMonat = string.Join(",", this.TriggerConfig.TriggerMonths.Distinct().Select(x => x.ToString()));
			this.TriggerWoche = string.Join(",", this.TriggerConfig.TriggerWeekDays.Distinct().Select(x => x.ToString()));
			this.TriggerTag = string.Join(",", this.TriggerConfig.TriggerDays.Distinct().Select(x => x.ToString()));

			///wird im Object nicht exakt abgebildet
			if (this.TriggerConfig.TriggerType == TriggerTypeEnum.Daily && this.TriggerConfig.TriggerDayType == TriggerDayTypeEnum.EveryXDay)
			{
				// Every-X-days keeps its interval in TriggerTag, replacing the day list;
				// Properties2Trigger reads it back from the first entry of TriggerDays.
				this.TriggerTag = _triggerCnfig.TriggerEveryNDay.ToString();
			}
		}

		/// <summary>
		/// Überträgt die Properties in die Triggerkonfiguration.
		/// </summary>
		public void Properties2Trigger()
		{
			// Replaces any existing config, so unsaved changes made to TriggerConfig are lost.
			_triggerCnfig = new TriggerConfig();
			_triggerCnfig.TriggerType = (TriggerTypeEnum)this.TriggerType;
			// Without a start date the job starts at DateTime.MaxValue, so a daily job that never
			// ran is never due.
			_triggerCnfig.StartDate = this.StartDatum.HasValue ? this.StartDatum.Value : DateTime.MaxValue;

			if (this.EndExecutionPeriodTime.HasValue)
				_triggerCnfig.EndDate = this.EndExecutionPeriodTime;

			if (!string.IsNullOrWhiteSpace(this.TriggerMonat))
				_triggerCnfig.TriggerMonths = this.TriggerMonat.Split(',').Select<string, Int32>(int.Parse).Distinct().ToList();
			if (!string.IsNullOrWhiteSpace(this.TriggerTag))
				_triggerCnfig.TriggerDays = this.TriggerTag.Split(',').Select<string, Int32>(int.Parse).Distinct().ToList();
			if (!string.IsNullOrWhiteSpace(this.TriggerWoche))
				_triggerCnfig.TriggerWeekDays = this.TriggerWoche.Split(',').Select<string, Int32>(int.Parse).Distinct().ToList();
			
			_triggerCnfig.TriggerMinute = this.TriggerMinute;
			_triggerCnfig.TriggerDayType = (TriggerDayTypeEnum)this.TriggerTagType;

			///wird im Object nicht exakt abgebildet
			if (_triggerCnfig.TriggerType == TriggerTypeEnum.Daily && _triggerCnfig.TriggerDayType == TriggerDayTypeEnum.EveryXDay)
			{
				// The interval comes from the first stored day value, e.g. TriggerTag "3" gives
				// every 3 days; without a value it stays 0.
				_triggerCnfig.TriggerEveryNDay = 0;
				if (_triggerCnfig.TriggerDays.Count > 0) 
					_triggerCnfig.TriggerEveryNDay = _triggerCnfig.TriggerDays[0];
			}
		}

		/// <summary>
		/// False only while the job waits in the queue; a job already executing can still be queued
		/// again.
		/// </summary>
		public bool CanEnqueue()
		{
			return !(this.StatusPipeline == ExecutionStatusEnum.InQueue);
		}
	}
}
