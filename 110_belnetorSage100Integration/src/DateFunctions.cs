using System;

namespace belnetor.Sage100.Integration
{
    public static class DateFunctions
    {
        /// <summary>
        /// The company's current year (the calendar year).
        /// </summary>
        public static short ManJahr => (short)DateTime.Today.Year;
    }
}
