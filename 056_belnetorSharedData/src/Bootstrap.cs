using System;
using System.Data;
using Dapper;

namespace belnetor.Shared.Data
{
    public static class Bootstrap
    {
        /// <summary>
        /// Sets Dapper up once per process: dates read from the database are local times (the
        /// callers store local times and call ToLocalTime before saving).
        /// </summary>
        public static void BoostrapDapper()
        {
            SqlMapper.AddTypeHandler(new LocalDateTimeHandler());
        }

        private class LocalDateTimeHandler : SqlMapper.TypeHandler<DateTime>
        {
            public override void SetValue(IDbDataParameter parameter, DateTime value)
            {
                parameter.DbType = DbType.DateTime;
                parameter.Value = value;
            }

            public override DateTime Parse(object value)
            {
                return DateTime.SpecifyKind(Convert.ToDateTime(value), DateTimeKind.Local);
            }
        }
    }
}
