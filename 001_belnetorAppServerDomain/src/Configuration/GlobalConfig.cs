/*
 * Holds one process-wide Autofac container that code in this assembly sets and any caller can read
 * through the static DependancyContainer property.
 */
using System.Net.Mail;
using System.Web.Http;
using Autofac;
using Autofac.Integration.SignalR;
using Autofac.Integration.WebApi;
 
namespace belnetor.App.Server.Domain.Configuration
{
    public static class GlobalConfig
    {
        private static IContainer _container;

        public static IContainer DependancyContainer => _container;

        /// <summary>
        /// Overwrites any earlier container; until this is called, DependancyContainer returns
        /// null.
        /// </summary>
        internal static void SetDependancyContainer(IContainer container)
        {
            _container = container;
        }
    }
}
