/*
 * Dispatches a context to every listener type registered for its ListId. On first access, the
 * lazily created singleton scans the application directory once and caches the matching types per
 * list, sorted by priority. ExecuteDcm then creates a new instance of each listener per call and
 * passes them all the same context, so listeners can read its values and cancel the rest. A
 * failure in creating or running a listener is caught and stored on the context rather than thrown
 * to the caller.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace belnetor.MDE.Shared.Customizing
{
    public sealed class DcmManager
    {
        static volatile DcmManager instance;
        static object syncRoot = new Object();

        Dictionary<DCMDefinitionList, List<listenerCache>> _listeners;

        DcmManager( )
        {
            // load all listeners
            loadlisteners( );
        }

        public static DcmManager Instance
        {
            get
            {
                if ( instance == null )
                {
                    lock ( syncRoot )
                    {
                        // The second null check inside the lock stops a thread that waited on the
                        // lock from running the scan a second time.
                        if ( instance == null ) instance = new DcmManager( );
                    }
                }
                return instance;
            }
        }

        void loadlisteners( )
        {
            // key is DCMDefinitionList and value is List of type listeners
            _listeners = new Dictionary<DCMDefinitionList, List<listenerCache>>( );

            // Only files matching *DCM* beside the executing assembly are searched, and only types
            // whose names contain DcmHandler are kept.
            var types = ReflectionHelper.GetAttributeAssociatedTypes<DcmListenerAttribute>( "*DCM*", "DcmHandler" );
            foreach ( var type in types )
            {
                var attributes = type.GetCustomAttributes( typeof ( DcmListenerAttribute ), false );
                foreach ( DcmListenerAttribute attribute in attributes )
                {
                    if ( !_listeners.ContainsKey( attribute.DefinitionListId ) ) _listeners.Add( attribute.DefinitionListId, new List<listenerCache>( ) );
                    _listeners[attribute.DefinitionListId].Add( new listenerCache { attribute = attribute, listener = type } );
                }
            }

            // sort listeners by priority
            foreach ( var key in _listeners.Keys.ToList( ) )
            {
                _listeners[key] = _listeners[key].OrderBy( x => x.attribute.Priority ).ToList( );
            }
        }

        public void ExecuteDcm( IDcmContext context )
        {
            if ( !_listeners.ContainsKey( context.ListId ) ) return;

            foreach ( var listener in _listeners[context.ListId] )
            {
                executeDcm( listener, context );
                // A listener that sets Cancel, or one that threw, stops all listeners sorted after
                // it.
                if ( context.Cancel ) return;
            }
        }

        void executeDcm( listenerCache listener, IDcmContext context )
        {
            try
            {
                var instance = Activator.CreateInstance( listener.listener) as IDcmCallback;
                // A type that does not implement IDcmCallback yields null from the as cast. The
                // ArgumentException thrown here is caught below like any other listener error.
                if (instance == null) throw new ArgumentException(string.Format("Could not create Instance {0}", listener.listener.ToString()));

                instance.Entry( context );
            }
            catch ( Exception ex )
            {
                context.Exception = ex;
                context.Cancel = true;
            }
        }
    }

    class listenerCache
    {
        public DcmListenerAttribute attribute;
        public Type listener;
    }
}
