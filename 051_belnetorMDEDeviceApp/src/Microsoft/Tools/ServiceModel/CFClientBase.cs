/*
 * Generic proxy base: derived clients pass per-operation settings and a request object to Invoke.
 * The constructor adds the credentials object to the binding parameters, so credentials set
 * through ClientCredentials before a call are used when Invoke builds its channel factory from
 * that collection. Each call builds, opens and closes its own factory, so nothing is reused
 * between calls. XmlBodyWriter writes the request body only when the message itself is serialized.
 */
using System;
using System.IO;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.ServiceModel.Description;
using System.ServiceModel.Security;
using System.Xml;
using System.Xml.Serialization;

namespace Microsoft.Tools.ServiceModel
{
    /// <summary>
    /// Base of the NetCFSvcUtil client proxies: sends one request message over a request channel
    /// of the binding and reads the reply. Request and reply bodies are the XmlSerializer form of
    /// the message classes (the service uses XmlSerializerFormat); a fault reply is thrown as
    /// CFFaultException.
    /// </summary>
    public class CFClientBase<TChannel> where TChannel : class
    {
        /// <summary>
        /// Per-operation data filled by the derived proxies; Action becomes the request's action
        /// header, and ExtraTypes go to both the request and the reply serializer.
        /// </summary>
        public class CFInvokeInfo
        {
            public string Action;
            public string ReplyAction;
            public bool RequestIsWrapped;
            public bool ResponseIsWrapped;
            public Type[] ExtraTypes;
        }

        private readonly Binding _binding;
        private readonly EndpointAddress _remoteAddress;
        private readonly BindingParameterCollection _parameters = new BindingParameterCollection();
        private readonly ClientCredentials _clientCredentials = new ClientCredentials();

        protected CFClientBase(Binding binding, EndpointAddress remoteAddress)
        {
            _binding = binding;
            _remoteAddress = remoteAddress;
            _parameters.Add(_clientCredentials);
        }

        public ClientCredentials ClientCredentials
        {
            get { return _clientCredentials; }
        }

        protected BindingParameterCollection Parameters
        {
            get { return _parameters; }
        }

        protected TRESPONSE Invoke<TREQUEST, TRESPONSE>(CFInvokeInfo info, TREQUEST request)
        {
            // A fresh factory is built for each call; the finally block closes it even when
            // sending, a fault or deserialization throws.
            IChannelFactory<IRequestChannel> factory = _binding.BuildChannelFactory<IRequestChannel>(_parameters);
            factory.Open();
            try
            {
                IRequestChannel channel = factory.CreateChannel(_remoteAddress);
                channel.Open();
                Message message = Message.CreateMessage(_binding.MessageVersion, info.Action,
                    new XmlBodyWriter(Serializer(typeof(TREQUEST), info.ExtraTypes), request));
                using (Message reply = channel.Request(message))
                {
                    if (reply.IsFault)
                    {
                        // Reads the fault with a 65536-byte buffer limit and throws only the
                        // reason text for the current culture, so the fault code and detail are
                        // not passed on.
                        MessageFault fault = MessageFault.CreateFault(reply, 0x10000);
                        throw new CFFaultException(fault.Reason.GetMatchingTranslation().Text);
                    }
                    // The reader is positioned on the body's first element, the wrapper root such
                    // as GetServerVersionResponse, which is what XmlSerializer expects.
                    using (XmlDictionaryReader reader = reply.GetReaderAtBodyContents())
                    {
                        return (TRESPONSE)Serializer(typeof(TRESPONSE), info.ExtraTypes).Deserialize(reader);
                    }
                }
            }
            finally
            {
                factory.Close();
            }
        }

        private static XmlSerializer Serializer(Type type, Type[] extraTypes)
        {
            // A new serializer is built on every call; null ExtraTypes selects the one-type
            // constructor.
            return extraTypes == null ? new XmlSerializer(type) : new XmlSerializer(type, extraTypes);
        }

        /// <summary>
        /// Adds a part specification whose body flag is protection: for action "*" to the
        /// channel-wide parts, otherwise only to that action's parts.
        /// </summary>
        public static void ApplyProtection(string action, ScopedMessagePartSpecification parts, bool protection)
        {
            MessagePartSpecification spec = new MessagePartSpecification(protection);
            if (action == "*") parts.AddParts(spec);
            else parts.AddParts(spec, action);
        }

        public static bool IsSecureMessageBinding(Binding binding)
        {
            return binding.CreateBindingElements().Find<SecurityBindingElement>() != null;
        }

        private sealed class XmlBodyWriter : BodyWriter
        {
            private readonly XmlSerializer _serializer;
            private readonly object _body;

            /// <summary>
            /// base(true) marks the body as buffered, so it may be written more than once.
            /// </summary>
            public XmlBodyWriter(XmlSerializer serializer, object body) : base(true)
            {
                _serializer = serializer;
                _body = body;
            }

            protected override void OnWriteBodyContents(XmlDictionaryWriter writer)
            {
                _serializer.Serialize(writer, _body);
            }
        }
    }
}
