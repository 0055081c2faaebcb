/*
 * Enumerations that pick a task's trigger interval and, for daily triggers, which days count.
 */
namespace belnetor.GeplanteAufgaben {
	public enum TriggerTypeEnum {
		Daily,
		Weekly,
		Monthly,
		Minutely,
		Secondly,
	}
	public enum TriggerDayTypeEnum {
		Daily,
		WorkingDays,
		EveryXDay
	}
}
