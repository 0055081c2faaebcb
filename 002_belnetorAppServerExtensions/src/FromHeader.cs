/*
 * Lets a Web API action parameter take its value from a named request header. The attribute is
 * placed on the parameter and hands its header name to a binding, which copies the header value
 * into the action arguments.
 */
using System;
using System.Net.Http;
using System.Threading;
using System.Threading.Tasks;
using System.Web.Http.Controllers;
using System.Web.Http.Metadata;
using System.Linq;
using System.Web.Http;

namespace belnetor.App.Server.Extensions
{
    public class FromHeaderBinding : HttpParameterBinding
    {
        private string _name;

        public FromHeaderBinding(HttpParameterDescriptor parameter, string headerName)
            : base(parameter)
        {
            // The attribute does no check of its own, so an empty name is rejected only here, when
            // GetBinding creates the binding.
            if (String.IsNullOrEmpty(headerName)) throw new ArgumentNullException("headerName");
            _name = headerName;
        }

        public override Task ExecuteBindingAsync(ModelMetadataProvider metadataProvider, HttpActionContext actionContext, CancellationToken cancellationToken)
        {
            System.Collections.Generic.IEnumerable<string> values;
            if (actionContext.Request.Headers.TryGetValues(_name, out values))
            {
                // Only the first value of a repeated header is kept; when the header is absent,
                // the argument is left unset.
                actionContext.ActionArguments[Descriptor.ParameterName] = values.FirstOrDefault();
            }

            var tcs = new TaskCompletionSource<object>();
            tcs.SetResult(null);
            return tcs.Task;
        }
    }

    public class FromHeaderAttribute : ParameterBindingAttribute
    {
        private string _name;

        public FromHeaderAttribute(string headerName)
        {
            _name = headerName;
        }

        public override HttpParameterBinding GetBinding(HttpParameterDescriptor parameter)
        {
            return new FromHeaderBinding(parameter, _name);
        }
    }
}
