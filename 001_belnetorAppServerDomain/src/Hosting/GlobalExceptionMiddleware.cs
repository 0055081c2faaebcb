/*
 * Wraps the rest of the OWIN pipeline so that any exception thrown downstream is logged as fatal
 * and not rethrown, ending the request with whatever response had already been set.
 */
using System.Threading.Tasks;
using Microsoft.Owin;
using NLog;

namespace belnetor.App.Server.Domain.Hosting
{
    public class GlobalExceptionMiddleware : OwinMiddleware
    {
        private static readonly Logger logger = LogManager.GetCurrentClassLogger();
        public GlobalExceptionMiddleware(OwinMiddleware next)
            : base(next)
        {
        }

        public override async Task Invoke(IOwinContext context)
        {
            try
            {
                await this.Next.Invoke(context);
            }
            catch (System.Exception ex)
            {
                logger.Fatal(ex);
            }
        }
    }
}
