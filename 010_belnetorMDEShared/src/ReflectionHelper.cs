/*
 * Provides reflection helpers. One scan loads the assemblies beside the executing one and collects
 * the types that carry a given attribute. The other helpers access a field by name and search up
 * the inheritance chain to find it. ContainsField, GetFieldValue and SetFieldValue all build on
 * the walk done by GetFieldInfo. The value helpers throw when the object is null or no field
 * matches, whereas ContainsField returns false.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace belnetor.MDE.Shared
{
    public class ReflectionHelper
    {
        public static List<Type> GetAttributeAssociatedTypes<T>( String filesSearchPattern, string nameContains ) where T : Attribute
        {
            // CodeBase is a URI, so it goes through Uri.LocalPath to get a file system path before
            // the directory name is taken.
            var codeBase = System.IO.Path.GetDirectoryName( new Uri( Assembly.GetExecutingAssembly( ).GetName( ).CodeBase ).LocalPath );
            var searchResult = System.IO.Directory.GetFiles( codeBase, filesSearchPattern );
            var result = new List<Type>( );

            foreach ( var file in searchResult )
            {
                try
                {
                    // A file that is not an assembly is skipped. A file that otherwise fails to load,
                    // or whose types cannot all be loaded, makes the exception propagate and aborts
                    // the whole scan.
                    var dll = Assembly.LoadFrom( file );
                    // Because inherit is false, only types that declare T themselves count. The
                    // name filter is a case-sensitive substring match.
                    foreach ( var element in from t in dll.GetTypes( )
                                             where t.Name.Contains( nameContains )
                                             let attr = t.GetCustomAttributes( typeof ( T ), false )
                                             where attr.Length != 0
                                             select t )
                    {
                        result.Add( element );
                    }
                }
                catch ( BadImageFormatException )
                {
                    continue;
                }
                catch ( Exception )
                {
                    throw;
                }
            }
            return result;
        }

        /// <summary>
        /// Any exception from the lookup, such as one caused by a null type or a null name, becomes
        /// false.
        /// </summary>
        public static bool ContainsField( Type type, string propertyName )
        {
            try
            {
                return GetFieldInfo(type, propertyName) != null;
            }
            catch (Exception)
            {
                return false;
            }
        }

        public static FieldInfo GetFieldInfo( Type type, string propertyName )
        {
            FieldInfo field = null;
            // Type.GetField with these flags does not return private fields declared on base
            // classes, so each base type is queried in turn until one matches or BaseType becomes
            // null. Example: a private field declared on base B of derived D is missed when D is
            // queried, then found when B is queried.
            do
            {
                field = type.GetField( propertyName, BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance );
                type = type.BaseType;
            }
            while ( field == null && type != null );

            return field;
        }

        public static object GetFieldValue( object obj, string propertyName )
        {
            if ( obj == null ) throw new System.ArgumentException( "obj" );
            var type = obj.GetType( );
            var field = GetFieldInfo( type, propertyName );
            if ( field == null ) throw new ArgumentOutOfRangeException( "propertyName", string.Format( "Couldn't find property {0} in type {1}", propertyName, type.FullName ) );

            return field.GetValue( obj );
        }

        public static void SetFieldValue( object obj, string propertyName, object val )
        {
            if ( obj == null ) throw new System.ArgumentException( "obj" );
            var type = obj.GetType( );
            var field = GetFieldInfo( type, propertyName );
            if ( field == null ) throw new ArgumentOutOfRangeException( "propertyName", string.Format( "Couldn't find property {0} in type {1}", propertyName, type.FullName ) );
            field.SetValue( obj, val );
        }

    }
}
