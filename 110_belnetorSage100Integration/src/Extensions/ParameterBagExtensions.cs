using Sagede.OfficeLine.Shared;

namespace belnetor.Sage100.Integration.Extensions
{
    public static class ParameterBagExtensions
    {
        /// <summary>
        /// Copies every value of the bag into the target (a value of the same name is replaced).
        /// </summary>
        public static void CopyTo(this ParameterBag source, ParameterBag target)
        {
            foreach (var key in source.ObjectValues.Keys) target.ObjectValues[key] = source.ObjectValues[key];
            foreach (var key in source.ShortValues.Keys) target.ShortValues[key] = source.ShortValues[key];
            foreach (var key in source.StringValues.Keys) target.StringValues[key] = source.StringValues[key];
            foreach (var key in source.IntegerValues.Keys) target.IntegerValues[key] = source.IntegerValues[key];
        }
    }
}
