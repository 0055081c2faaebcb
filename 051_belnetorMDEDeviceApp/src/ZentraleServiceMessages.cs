/*
 * Defines the XmlSerializer shapes of the calls to the central service and of its replies. A
 * field's name, namespace and Order fix the XML exactly, so any rename or reorder changes what the
 * service receives or what the client can read back. Request classes with fields carry a
 * parameterless constructor for XmlSerializer plus a constructor that fills all fields. Each
 * response class holds a single Result member.
 */
namespace belnetor.MDE.Device.App {
    using System.Data.SqlClient;
    using System.Xml.Serialization;

    // Wrapped request/response messages of IZentraleService (element = operation name, namespace http://tempuri.org/).
    [XmlRoot(ElementName = "GetServerVersion", Namespace = "http://tempuri.org/")]
    public class GetServerVersionRequest {
    }

    /// <summary>
    /// Reply wrapper of GetServerVersion; the field name GetServerVersionResult must match the
    /// reply's child element, or the field stays null.
    /// </summary>
    [XmlRoot(ElementName = "GetServerVersionResponse", Namespace = "http://tempuri.org/")]
    public class GetServerVersionResponse {
        /// <summary>
        /// Once any member sets Order, XmlSerializer requires Order on every member of that class,
        /// as all of these classes do.
        /// </summary>
        [XmlElement(Namespace = "http://tempuri.org/", Order = 0)]
        public string GetServerVersionResult;
    }

    [XmlRoot(ElementName = "CreateSqlCeDB", Namespace = "http://tempuri.org/")]
    public class CreateSqlCeDBRequest {
        /// <summary>
        /// Children are written in Order sequence, here machineID, alias, isOnline; renaming a
        /// field or changing its Order changes the XML the service reads.
        /// </summary>
        [XmlElement(Namespace = "http://tempuri.org/", Order = 0)]
        public string machineID;
        [XmlElement(Namespace = "http://tempuri.org/", Order = 1)]
        public string alias;
        /// <summary>
        /// A bool is written as true or false.
        /// </summary>
        [XmlElement(Namespace = "http://tempuri.org/", Order = 2)]
        public bool isOnline;

        /// <summary>
        /// XmlSerializer needs a public parameterless constructor even to serialize; the second
        /// constructor only sets the three fields.
        /// </summary>
        public CreateSqlCeDBRequest() {
        }

        public CreateSqlCeDBRequest(string machineID, string alias, bool isOnline) {
            this.machineID = machineID;
            this.alias = alias;
            this.isOnline = isOnline;
        }
    }

    [XmlRoot(ElementName = "CreateSqlCeDBResponse", Namespace = "http://tempuri.org/")]
    public class CreateSqlCeDBResponse {
        [XmlElement(Namespace = "http://tempuri.org/", Order = 0)]
        public string CreateSqlCeDBResult;
    }

    /// <summary>
    /// Same members and order as CreateSqlCeDBRequest; only the root element names differ.
    /// </summary>
    [XmlRoot(ElementName = "CreateSQLiteDB", Namespace = "http://tempuri.org/")]
    public class CreateSQLiteDBRequest {
        [XmlElement(Namespace = "http://tempuri.org/", Order = 0)]
        public string machineID;
        [XmlElement(Namespace = "http://tempuri.org/", Order = 1)]
        public string alias;
        [XmlElement(Namespace = "http://tempuri.org/", Order = 2)]
        public bool isOnline;

        public CreateSQLiteDBRequest() {
        }

        public CreateSQLiteDBRequest(string machineID, string alias, bool isOnline) {
            this.machineID = machineID;
            this.alias = alias;
            this.isOnline = isOnline;
        }
    }

    [XmlRoot(ElementName = "CreateSQLiteDBResponse", Namespace = "http://tempuri.org/")]
    public class CreateSQLiteDBResponse {
        [XmlElement(Namespace = "http://tempuri.org/", Order = 0)]
        public string CreateSQLiteDBResult;
    }

    [XmlRoot(ElementName = "GetAliasList", Namespace = "http://tempuri.org/")]
    public class GetAliasListRequest {
    }

    /// <summary>
    /// Array items in any namespace other than the one given below are skipped as unknown elements
    /// rather than read.
    /// </summary>
    [XmlRoot(ElementName = "GetAliasListResponse", Namespace = "http://tempuri.org/")]
    public class GetAliasListResponse {
        // The service host (Mono's WCF) writes list items in the data-contract arrays namespace.
        [XmlArray(Namespace = "http://tempuri.org/", Order = 0)]
        [XmlArrayItem(Namespace = "http://schemas.microsoft.com/2003/10/Serialization/Arrays")]
        public string[] GetAliasListResult;
    }

    [XmlRoot(ElementName = "ExecuteSql", Namespace = "http://tempuri.org/")]
    public class ExecuteSqlRequest {
        [XmlElement(Namespace = "http://tempuri.org/", Order = 0)]
        public string alias;
        /// <summary>
        /// The SQL text travels as a plain string element; XmlSerializer escapes characters such as
        /// &lt; and &amp;.
        /// </summary>
        [XmlElement(Namespace = "http://tempuri.org/", Order = 1)]
        public string sql;

        public ExecuteSqlRequest() {
        }

        public ExecuteSqlRequest(string alias, string sql) {
            this.alias = alias;
            this.sql = sql;
        }
    }

    [XmlRoot(ElementName = "ExecuteSqlResponse", Namespace = "http://tempuri.org/")]
    public class ExecuteSqlResponse {
        [XmlElement(Namespace = "http://tempuri.org/", Order = 0)]
        public int ExecuteSqlResult;
    }

    [XmlRoot(ElementName = "ExecuteSp", Namespace = "http://tempuri.org/")]
    public class ExecuteSpRequest {
        [XmlElement(Namespace = "http://tempuri.org/", Order = 0)]
        public string alias;
        [XmlElement(Namespace = "http://tempuri.org/", Order = 1)]
        public string storageProcedure;
        /// <summary>
        /// Written as a parameters element with one child per SqlParameter, in array order; a null
        /// array writes no element.
        /// </summary>
        [XmlArray(Namespace = "http://tempuri.org/", Order = 2)]
        [XmlArrayItem(Namespace = "http://tempuri.org/")]
        public SqlParameter[] parameters;

        public ExecuteSpRequest() {
        }

        /// <summary>
        /// Stores the array reference as given, so changes to the caller's SqlParameter objects
        /// made before the call show up in the request.
        /// </summary>
        public ExecuteSpRequest(string alias, string storageProcedure, SqlParameter[] parameters) {
            this.alias = alias;
            this.storageProcedure = storageProcedure;
            this.parameters = parameters;
        }
    }

    [XmlRoot(ElementName = "ExecuteSpResponse", Namespace = "http://tempuri.org/")]
    public class ExecuteSpResponse {
        /// <summary>
        /// A byte[] travels as base64 text and comes back as raw bytes; what those bytes encode is
        /// left to the caller.
        /// </summary>
        [XmlElement(Namespace = "http://tempuri.org/", Order = 0)]
        public byte[] ExecuteSpResult;
    }

    [XmlRoot(ElementName = "GetDataTable", Namespace = "http://tempuri.org/")]
    public class GetDataTableRequest {
        [XmlElement(Namespace = "http://tempuri.org/", Order = 0)]
        public string alias;
        [XmlElement(Namespace = "http://tempuri.org/", Order = 1)]
        public string query;
        /// <summary>
        /// table is sent as its own element, after query.
        /// </summary>
        [XmlElement(Namespace = "http://tempuri.org/", Order = 2)]
        public string table;

        /// <summary>
        /// Parameterless constructor for XmlSerializer, as in the other request classes.
        /// </summary>
        public GetDataTableRequest() {
        }

        public GetDataTableRequest(string alias, string query, string table) {
            this.alias = alias;
            this.query = query;
            this.table = table;
        }
    }

    [XmlRoot(ElementName = "GetDataTableResponse", Namespace = "http://tempuri.org/")]
    public class GetDataTableResponse {
        [XmlElement(Namespace = "http://tempuri.org/", Order = 0)]
        public byte[] GetDataTableResult;
    }

    /// <summary>
    /// Same members and order as GetDataTableRequest; only the root names differ, and its response
    /// also carries bytes.
    /// </summary>
    [XmlRoot(ElementName = "GetDataSet", Namespace = "http://tempuri.org/")]
    public class GetDataSetRequest {
        [XmlElement(Namespace = "http://tempuri.org/", Order = 0)]
        public string alias;
        [XmlElement(Namespace = "http://tempuri.org/", Order = 1)]
        public string query;
        [XmlElement(Namespace = "http://tempuri.org/", Order = 2)]
        public string table;

        public GetDataSetRequest() {
        }

        public GetDataSetRequest(string alias, string query, string table) {
            this.alias = alias;
            this.query = query;
            this.table = table;
        }
    }

    [XmlRoot(ElementName = "GetDataSetResponse", Namespace = "http://tempuri.org/")]
    public class GetDataSetResponse {
        [XmlElement(Namespace = "http://tempuri.org/", Order = 0)]
        public byte[] GetDataSetResult;
    }

    [XmlRoot(ElementName = "UploadSql", Namespace = "http://tempuri.org/")]
    public class UploadSqlRequest {
        [XmlElement(Namespace = "http://tempuri.org/", Order = 0)]
        public string alias;
        [XmlElement(Namespace = "http://tempuri.org/", Order = 1)]
        public string fileName;
        [XmlElement(Namespace = "http://tempuri.org/", Order = 2)]
        public long length;
        /// <summary>
        /// The whole file is held in memory as one array and sent inline as base64 within this
        /// single message; length travels as its own element.
        /// </summary>
        [XmlElement(Namespace = "http://tempuri.org/", Order = 3)]
        public byte[] fileByteStream;

        public UploadSqlRequest() {
        }

        /// <summary>
        /// Sets the four fields in the order they are written.
        /// </summary>
        public UploadSqlRequest(string alias, string fileName, long length, byte[] fileByteStream) {
            this.alias = alias;
            this.fileName = fileName;
            this.length = length;
            this.fileByteStream = fileByteStream;
        }
    }

    [XmlRoot(ElementName = "UploadSqlResponse", Namespace = "http://tempuri.org/")]
    public class UploadSqlResponse {
        /// <summary>
        /// The upload's result is a single int element.
        /// </summary>
        [XmlElement(Namespace = "http://tempuri.org/", Order = 0)]
        public int UploadSqlResult;
    }
}
