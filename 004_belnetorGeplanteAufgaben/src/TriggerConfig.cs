using System;
using System.Collections.Generic;

namespace belnetor.GeplanteAufgaben {

	public enum MandantModeEnum {
		NotRequired,
		Instantinate,
		InstantinateUndCache,
		NoMandant = NotRequired,
	}
	public enum ExecutionStatusEnum {
		Unknown,
		OK,
		Error,
		InQueue,
		Executing,
		Canceled,
		Running = Executing
	}

	/// <summary>
	/// Mandantenverarbeitung
	/// </summary>
	public enum MandantPropertiesEnum {
		manPropEndpoint = 250208400,
		manPropEmail = 250208401,
		manPropEmailSMTP = 250208405
	}

	public enum PipeLineStatusEnum {
		Stoped,
		Started,
		Paused,
		ShuttingDown
	}

	/// <summary>
	/// Works out the next run from the previous run; DateTime.MaxValue means no run can be found.
	/// </summary>
	public class TriggerConfig {
		public TriggerTypeEnum TriggerType { get; set; }
		public TriggerDayTypeEnum TriggerDayType { get; set; }

		private List<Int32> _triggerMonths;
		/// <summary>
		/// Monate in welchen der Job ausgeführt werden soll
		/// </summary>
		public List<Int32> TriggerMonths
		{
			get
			{
				if (_triggerMonths == null)
					_triggerMonths = new List<Int32>();
				return _triggerMonths;
			}
			set
			{
				_triggerMonths = value;
			}
		}

		private List<Int32> _triggerWeekDays;
		/// <summary>
		/// Wochentage an welchen der Job ausgeführt werden soll
		/// </summary>
		public List<Int32> TriggerWeekDays
		{
			get
			{
				if (_triggerWeekDays == null)
					_triggerWeekDays = new List<Int32>();
				return _triggerWeekDays;
			}
			set
			{
				_triggerWeekDays = value;
			}
		}

		private List<Int32> _triggerDays;
		/// <summary>
		/// Ordinals der aufzuführenden Tagen im Monaten nach TriggerMonths
		/// </summary>
		public List<Int32> TriggerDays
		{
			get
			{
				if (_triggerDays == null)
					_triggerDays = new List<Int32>();
				return _triggerDays;
			}
			set
			{
				_triggerDays = value;
			}
		}

		/// <summary>
		/// Alle N Tage
		/// </summary>
		public int TriggerEveryNDay { get; set; }
		/// <summary>
		/// Zeit Intervall in Minuten
		/// </summary>
		public decimal TriggerMinute { get; set; }
		/// <summary>
		/// Startzeit des Jobs
		/// </summary>
		public DateTime StartDate { get; set; }
		/// <summary>
		/// Endzeit des Jobs
		/// </summary>
		public DateTime? EndDate { get; set; }

		public DateTime GetNextExecutionDate(DateTime lastExecution) {
			DateTime nextExecution;

			switch (TriggerType) {
				case TriggerTypeEnum.Daily:
					nextExecution = getNextExecutionDateDaily(lastExecution);
					break;
				case TriggerTypeEnum.Weekly:
					nextExecution = getNextExecutionDateWeekly(lastExecution);
					break;
				case TriggerTypeEnum.Monthly:
					nextExecution = getNextExecutionDateMonthly(lastExecution);
					break;
				case TriggerTypeEnum.Minutely:
					nextExecution = getNextExecutionDateMinutely(lastExecution);
					break;
				case TriggerTypeEnum.Secondly:
					nextExecution = getNextExecutionDateSecondly(lastExecution);
					break;
				default:
					return DateTime.MaxValue;
			}

			// With an end time the run is limited to a daily window from StartDate to the end hour
			// and minute.
			if (EndDate.HasValue) {
				TimeSpan ts = nextExecution.TimeOfDay;
				// A time of day already past, on today or an earlier day, is moved to now, which also
				// changes the date to today.
				if (nextExecution.Date <= DateTime.Now.Date && ts < DateTime.Now.TimeOfDay)
					nextExecution = DateTime.Now;
				DateTime securityEndDate = new DateTime(nextExecution.Year, nextExecution.Month, nextExecution.Day, EndDate.Value.Hour, EndDate.Value.Minute, 0);
				if (securityEndDate < nextExecution) {
					// Past the window end the run moves to the next day at StartDate's time of
					// day, e.g. end 18:00 and next 19:00 give tomorrow at the start time.
					return nextExecution.AddDays(1).Date.Add(StartDate.TimeOfDay);
				}
			}

			return nextExecution;
		}

		private DateTime getNextExecutionDateDaily(DateTime lastExecution) {
			DateTime d = lastExecution.Date;
			// Only a last run on DateTime.MinValue's date returns StartDate unchanged.
			if (d == DateTime.MinValue)
				return StartDate; // must run first time

			d = d.Add(StartDate.TimeOfDay);
			// If today's start time is still ahead of the last run, the job runs today.
			if (d > lastExecution)
				return d;

			int days = 0;
			if (TriggerDays.Count > 0) {
				days = TriggerDays[0];	// Daily | Every X days has only one required value
			}
			if (days == 0) {
				days = 1;	// Daily (Interval 1) | Working days has no required value
			}

			///Runs every day
			if (TriggerDayType == TriggerDayTypeEnum.Daily) {
				return d.AddDays(days); 
			///Runs every X days
			} else if (TriggerDayType == TriggerDayTypeEnum.EveryXDay) {
				return d.AddDays(days);
			///Runs  on Mon, Tue, Wed, Thu, Fri
			} else if (TriggerDayType == TriggerDayTypeEnum.WorkingDays) {				
				// Steps day by day from the last run's date at the start time, skipping Saturday
				// and Sunday, e.g. Friday goes to Monday.
				while (true) {
					d = d.AddDays(1d);
					if (d.DayOfWeek != DayOfWeek.Saturday && d.DayOfWeek != DayOfWeek.Sunday)
						return d;
				}
			}
			
			return DateTime.MaxValue;
		}

		private DateTime getNextExecutionDateWeekly(DateTime lastExecution) {
			DateTime d = lastExecution.Date;
			d = d.Add(StartDate.TimeOfDay);
			if (d > lastExecution)
				d = d.AddDays(-1);

			if (TriggerWeekDays.Count == 0)
				return DateTime.MaxValue;

			while (true) {
				d = d.AddDays(1);
				// Weekdays are compared as DayOfWeek numbers, Sunday 0 to Saturday 6.
				if (TriggerWeekDays.Contains(int.Parse(d.DayOfWeek.ToString("d"))))
					return d.Date.Add(StartDate.TimeOfDay);
			}
		}

		private DateTime getNextExecutionDateMonthly(DateTime lastExecution) {
			DateTime d = lastExecution.Date;
			d = d.Add(StartDate.TimeOfDay);
			if (d > lastExecution)
				d = d.AddDays(-1);

			if (TriggerMonths.Count == 0)
				return DateTime.MaxValue;
			if (TriggerDays.Count == 0)
				return DateTime.MaxValue;

			// Cannot end when no stored month in 1 to 12 can occur, or when no stored day can
			// match in those months.
			while (true) {
				d = d.AddDays(1d);
				if (!TriggerMonths.Contains(d.Month))
					continue;

				// A stored day of 32 means the last day of the month, e.g. 28 or 29 in February.
				bool lastDayOfMonth = TriggerDays.Contains(32);
				// Returns the date at the start time of day, without applying the start time
				// again.
				if (TriggerDays.Contains(d.Day))
					return d;

				if (lastDayOfMonth && d.Month != d.AddDays(1).Month)
					return d;
			}
		}

		private DateTime getNextExecutionDateMinutely(DateTime lastExecution) {
			// TriggerMinute is an interval in minutes, e.g. 2.5 gives 2 minutes 30 seconds after
			// the last run.
			return lastExecution.AddMinutes((double)this.TriggerMinute);
		}
		private DateTime getNextExecutionDateSecondly(DateTime lastExecution) {
			// The same TriggerMinute value is read here as seconds.
			return lastExecution.AddSeconds((double)this.TriggerMinute);
		}
	}
}
