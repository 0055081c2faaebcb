/*
 * Checks TriggerConfig.GetNextExecutionDate against fixed last-run times: daily variants,
 * weekdays, days of the month, minute and second intervals, empty day lists and the end-of-period
 * window. Every case builds its config through trigger(), which fixes the time of day to 08:00,
 * and compares the result with a time parsed by at(). The window tests build their times from
 * today's date instead.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using belnetor.GeplanteAufgaben;
using Xunit;

namespace GeplanteAufgaben.Tests
{
    /// <summary>
    /// TriggerConfig.GetNextExecutionDate: when the timer finds a task due. Start time of day 08:00;
    /// 2026-12-11 is a Friday, 2026-12-14 a Monday.
    /// </summary>
    public class TriggerConfigTests
    {
        /// <summary>
        /// Parses with the invariant culture and an exact pattern, so the expected times do not
        /// depend on the machine's locale.
        /// </summary>
        private static DateTime at(string s)
        {
            return DateTime.ParseExact(s, "yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Missing arrays become empty lists, so a case without days gets an empty list rather than
        /// null.
        /// </summary>
        private static TriggerConfig trigger(TriggerTypeEnum type, TriggerDayTypeEnum dayType = TriggerDayTypeEnum.Daily, int[] days = null, int[] weekDays = null, int[] months = null)
        {
            // StartDate's 08:00 is the time of day every daily, weekly and monthly run lands on.
            return new TriggerConfig
            {
                TriggerType = type,
                TriggerDayType = dayType,
                StartDate = at("2026-01-01 08:00"),
                TriggerDays = new List<int>(days ?? new int[0]),
                TriggerWeekDays = new List<int>(weekDays ?? new int[0]),
                TriggerMonths = new List<int>(months ?? new int[0]),
            };
        }

        [Theory]
        [InlineData(TriggerDayTypeEnum.Daily, 0, "2026-12-14 07:00", "2026-12-14 08:00")]      // start time still ahead today
        [InlineData(TriggerDayTypeEnum.Daily, 0, "2026-12-14 09:00", "2026-12-15 08:00")]
        [InlineData(TriggerDayTypeEnum.EveryXDay, 3, "2026-12-14 09:00", "2026-12-17 08:00")]
        [InlineData(TriggerDayTypeEnum.WorkingDays, 0, "2026-12-11 09:00", "2026-12-14 08:00")] // Friday -> Monday
        [InlineData(TriggerDayTypeEnum.WorkingDays, 0, "2026-12-14 09:00", "2026-12-15 08:00")]
        public void Daily(TriggerDayTypeEnum dayType, int everyNDays, string last, string next)
        {
            // everyNDays goes into TriggerDays only when positive; for EveryXDay with 3, a run on
            // Monday at 09:00 makes the next one Thursday at 08:00.
            var t = trigger(TriggerTypeEnum.Daily, dayType, everyNDays > 0 ? new[] { everyNDays } : null);
            Assert.Equal(at(next), t.GetNextExecutionDate(at(last)));
        }

        [Theory]
        [InlineData(new[] { 1, 3 }, "2026-12-14 07:00", "2026-12-14 08:00")] // Monday, before the start time
        [InlineData(new[] { 1, 3 }, "2026-12-14 09:00", "2026-12-16 08:00")] // Monday after the run -> Wednesday
        [InlineData(new[] { 0 }, "2026-12-12 09:00", "2026-12-13 08:00")]    // Sunday is 0
        public void Weekly(int[] weekDays, string last, string next)
        {
            // Weekdays are numbered from Sunday as 0, so {1, 3} is Monday and Wednesday; after
            // Monday's 09:00 run the next is Wednesday at 08:00.
            Assert.Equal(at(next), trigger(TriggerTypeEnum.Weekly, weekDays: weekDays).GetNextExecutionDate(at(last)));
        }

        [Theory]
        [InlineData(new[] { 2 }, new[] { 32 }, "2027-01-10 09:00", "2027-02-28 08:00")]   // 32 = last day of the month
        [InlineData(new[] { 2 }, new[] { 32 }, "2028-01-10 09:00", "2028-02-29 08:00")]   // leap year
        [InlineData(new[] { 1, 3 }, new[] { 15 }, "2027-01-20 09:00", "2027-03-15 08:00")] // February is not listed
        [InlineData(new[] { 12 }, new[] { 1, 20 }, "2026-12-14 09:00", "2026-12-20 08:00")]
        public void Monthly(int[] months, int[] days, string last, string next)
        {
            // TriggerDays 32 means the month's last day, so February gives the 28th or, in a leap
            // year, the 29th; months not listed, such as February in the {1, 3} case, are skipped.
            Assert.Equal(at(next), trigger(TriggerTypeEnum.Monthly, days: days, months: months).GetNextExecutionDate(at(last)));
        }

        [Fact]
        public void Minutely_and_secondly_both_read_TriggerMinute()
        {
            var last = at("2026-12-14 10:00");
            var t = trigger(TriggerTypeEnum.Minutely);
            // TriggerMinute is a decimal: 2.5 as Minutely is 150 s, while the same value as
            // Secondly is read as 2.5 s.
            t.TriggerMinute = 2.5m;
            Assert.Equal(last.AddSeconds(150), t.GetNextExecutionDate(last));
            t.TriggerType = TriggerTypeEnum.Secondly;
            Assert.Equal(last.AddSeconds(2.5), t.GetNextExecutionDate(last));
        }

        [Theory]
        [InlineData(TriggerTypeEnum.Weekly)]
        [InlineData(TriggerTypeEnum.Monthly)]
        public void Without_days_there_is_no_next_run(TriggerTypeEnum type)
        {
            // With no weekdays or month days there is no date to find, and DateTime.MaxValue is
            // returned as "never".
            Assert.Equal(DateTime.MaxValue, trigger(type).GetNextExecutionDate(at("2026-12-14 09:00")));
        }

        [Fact]
        public void End_of_period_window_moves_a_run_past_the_end_time_to_the_next_day_at_the_start_time()
        {
            // EndDate's time of day sets the window's end; at midnight the window ends at 00:00.
            var today = DateTime.Now.Date;
            var t = trigger(TriggerTypeEnum.Minutely);
            t.TriggerMinute = 1;

            // Window 08:00 - 00:00: every next run lies past the end.
            t.EndDate = today;
            // From 10:00 the next minutely run, 10:01, lies past the end, so it moves to tomorrow
            // at the start time 08:00.
            Assert.Equal(today.AddDays(1).AddHours(8), t.GetNextExecutionDate(today.AddHours(10)));

            // Window up to 23:59: a run at 23:59 is still inside.
            t.EndDate = today.AddHours(23).AddMinutes(59);
            // This part is only asserted while the real clock is before 23:59.
            if (DateTime.Now.TimeOfDay < new TimeSpan(23, 59, 0))
                Assert.Equal(today.AddHours(23).AddMinutes(59), t.GetNextExecutionDate(today.AddHours(23).AddMinutes(58)));
        }

        [Fact]
        public void End_of_period_window_keeps_a_run_due_on_a_later_day()
        {
            var today = DateTime.Now.Date;
            var t = trigger(TriggerTypeEnum.Daily);
            t.StartDate = today;
            // StartDate at midnight makes 00:00 the daily run time; the window ends at 23:59 the
            // same day.
            t.EndDate = today.AddHours(23).AddMinutes(59);

            // Daily at 00:00, window up to 23:59: after today's run the next one is tomorrow at 00:00, not now.
            Assert.Equal(today.AddDays(1), t.GetNextExecutionDate(today));
        }
    }
}
