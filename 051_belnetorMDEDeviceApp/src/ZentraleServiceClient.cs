namespace belnetor.MDE.Device.App {
    using System.Diagnostics;
    using System.ServiceModel;
    using System.ServiceModel.Channels;
    using Microsoft.Tools.ServiceModel;
    using System.Data.SqlClient;
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")]
    [DebuggerStepThroughAttribute()]
    public class ZentraleServiceClient : CFClientBase<IZentraleService>, IZentraleService {
        
        public static EndpointAddress EndpointAddress = new EndpointAddress("http://203.0.113.10:8002/belnetor/mde/zentraleservice");

        public ZentraleServiceClient() : 
                this(CreateDefaultBinding(), EndpointAddress) {
        }
        
        public ZentraleServiceClient(Binding binding, EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
            this.addProtectionRequirements(binding);
        }
        
        private GetServerVersionResponse GetServerVersion(GetServerVersionRequest request) {
            CFClientBase<IZentraleService>.CFInvokeInfo invokation = new CFClientBase<IZentraleService>.CFInvokeInfo();
            invokation.Action = "http://tempuri.org/IZentraleService/GetServerVersion";
            invokation.RequestIsWrapped = true;
            invokation.ReplyAction = "http://tempuri.org/IZentraleService/GetServerVersionResponse";
            invokation.ResponseIsWrapped = true;
            return this.Invoke<GetServerVersionRequest, GetServerVersionResponse>(invokation, request);
        }
        
        public string GetServerVersion() {
            GetServerVersionRequest inValue = new GetServerVersionRequest();
            GetServerVersionResponse retVal = this.GetServerVersion(inValue);
            return retVal.GetServerVersionResult;
        }
        
        private CreateSqlCeDBResponse CreateSqlCeDB(CreateSqlCeDBRequest request) {
            CFClientBase<IZentraleService>.CFInvokeInfo invokation = new CFClientBase<IZentraleService>.CFInvokeInfo();
            invokation.Action = "http://tempuri.org/IZentraleService/CreateSqlCeDB";
            invokation.RequestIsWrapped = true;
            invokation.ReplyAction = "http://tempuri.org/IZentraleService/CreateSqlCeDBResponse";
            invokation.ResponseIsWrapped = true;
            return this.Invoke<CreateSqlCeDBRequest, CreateSqlCeDBResponse>(invokation, request);
        }
        
        public string CreateSqlCeDB(string machineID, string alias, bool isOnline) {
            CreateSqlCeDBRequest inValue = new CreateSqlCeDBRequest(machineID, alias, isOnline);
            CreateSqlCeDBResponse retVal = this.CreateSqlCeDB(inValue);
            return retVal.CreateSqlCeDBResult;
        }
        
        private CreateSQLiteDBResponse CreateSQLiteDB(CreateSQLiteDBRequest request) {
            CFClientBase<IZentraleService>.CFInvokeInfo invokation = new CFClientBase<IZentraleService>.CFInvokeInfo();
            invokation.Action = "http://tempuri.org/IZentraleService/CreateSQLiteDB";
            invokation.RequestIsWrapped = true;
            invokation.ReplyAction = "http://tempuri.org/IZentraleService/CreateSQLiteDBResponse";
            invokation.ResponseIsWrapped = true;
            return this.Invoke<CreateSQLiteDBRequest, CreateSQLiteDBResponse>(invokation, request);
        }
        
        public string CreateSQLiteDB(string machineID, string alias, bool isOnline) {
            CreateSQLiteDBRequest inValue = new CreateSQLiteDBRequest(machineID, alias, isOnline);
            CreateSQLiteDBResponse retVal = this.CreateSQLiteDB(inValue);
            return retVal.CreateSQLiteDBResult;
        }
        
        private GetAliasListResponse GetAliasList(GetAliasListRequest request) {
            CFClientBase<IZentraleService>.CFInvokeInfo invokation = new CFClientBase<IZentraleService>.CFInvokeInfo();
            invokation.Action = "http://tempuri.org/IZentraleService/GetAliasList";
            invokation.RequestIsWrapped = true;
            invokation.ReplyAction = "http://tempuri.org/IZentraleService/GetAliasListResponse";
            invokation.ResponseIsWrapped = true;
            return this.Invoke<GetAliasListRequest, GetAliasListResponse>(invokation, request);
        }
        
        public string[] GetAliasList() {
            GetAliasListRequest inValue = new GetAliasListRequest();
            GetAliasListResponse retVal = this.GetAliasList(inValue);
            return retVal.GetAliasListResult;
        }
        
        private ExecuteSqlResponse ExecuteSql(ExecuteSqlRequest request) {
            CFClientBase<IZentraleService>.CFInvokeInfo invokation = new CFClientBase<IZentraleService>.CFInvokeInfo();
            invokation.Action = "http://tempuri.org/IZentraleService/ExecuteSql";
            invokation.RequestIsWrapped = true;
            invokation.ReplyAction = "http://tempuri.org/IZentraleService/ExecuteSqlResponse";
            invokation.ResponseIsWrapped = true;
            return this.Invoke<ExecuteSqlRequest, ExecuteSqlResponse>(invokation, request);
        }
        
        public int ExecuteSql(string alias, string sql) {
            ExecuteSqlRequest inValue = new ExecuteSqlRequest(alias, sql);
            ExecuteSqlResponse retVal = this.ExecuteSql(inValue);
            return retVal.ExecuteSqlResult;
        }
        
        private ExecuteSpResponse ExecuteSp(ExecuteSpRequest request) {
            CFClientBase<IZentraleService>.CFInvokeInfo invokation = new CFClientBase<IZentraleService>.CFInvokeInfo();
            invokation.Action = "http://tempuri.org/IZentraleService/ExecuteSp";
            invokation.ExtraTypes = new System.Type[] { typeof(System.MarshalByRefObject), typeof(SqlParameter[]) };
            invokation.RequestIsWrapped = true;
            invokation.ReplyAction = "http://tempuri.org/IZentraleService/ExecuteSpResponse";
            invokation.ResponseIsWrapped = true;
            return this.Invoke<ExecuteSpRequest, ExecuteSpResponse>(invokation, request);
        }
        
        public byte[] ExecuteSp(string alias, string storageProcedure, SqlParameter[] parameters) {
            ExecuteSpRequest inValue = new ExecuteSpRequest(alias, storageProcedure, parameters);
            ExecuteSpResponse retVal = this.ExecuteSp(inValue);
            return retVal.ExecuteSpResult;
        }
        
        private GetDataTableResponse GetDataTable(GetDataTableRequest request) {
            CFClientBase<IZentraleService>.CFInvokeInfo invokation = new CFClientBase<IZentraleService>.CFInvokeInfo();
            invokation.Action = "http://tempuri.org/IZentraleService/GetDataTable";
            invokation.ExtraTypes = new System.Type[] { typeof(System.MarshalByRefObject), typeof(SqlParameter[]) };
            invokation.RequestIsWrapped = true;
            invokation.ReplyAction = "http://tempuri.org/IZentraleService/GetDataTableResponse";
            invokation.ResponseIsWrapped = true;
            return this.Invoke<GetDataTableRequest, GetDataTableResponse>(invokation, request);
        }
        
        public byte[] GetDataTable(string alias, string query, string table) {
            GetDataTableRequest inValue = new GetDataTableRequest(alias, query, table);
            GetDataTableResponse retVal = this.GetDataTable(inValue);
            return retVal.GetDataTableResult;
        }
        
        private GetDataSetResponse GetDataSet(GetDataSetRequest request) {
            CFClientBase<IZentraleService>.CFInvokeInfo invokation = new CFClientBase<IZentraleService>.CFInvokeInfo();
            invokation.Action = "http://tempuri.org/IZentraleService/GetDataSet";
            invokation.ExtraTypes = new System.Type[] { typeof(System.MarshalByRefObject), typeof(SqlParameter[]) };
            invokation.RequestIsWrapped = true;
            invokation.ReplyAction = "http://tempuri.org/IZentraleService/GetDataSetResponse";
            invokation.ResponseIsWrapped = true;
            return this.Invoke<GetDataSetRequest, GetDataSetResponse>(invokation, request);
        }
        
        public byte[] GetDataSet(string alias, string query, string table) {
            GetDataSetRequest inValue = new GetDataSetRequest(alias, query, table);
            GetDataSetResponse retVal = this.GetDataSet(inValue);
            return retVal.GetDataSetResult;
        }
        
        private UploadSqlResponse UploadSql(UploadSqlRequest request) {
            CFClientBase<IZentraleService>.CFInvokeInfo invokation = new CFClientBase<IZentraleService>.CFInvokeInfo();
            invokation.Action = "http://tempuri.org/IZentraleService/UploadSql";
            invokation.ExtraTypes = new System.Type[] { typeof(System.MarshalByRefObject), typeof(SqlParameter[]) };
            invokation.RequestIsWrapped = true;
            invokation.ReplyAction = "http://tempuri.org/IZentraleService/UploadSqlResponse";
            invokation.ResponseIsWrapped = true;
            return this.Invoke<UploadSqlRequest, UploadSqlResponse>(invokation, request);
        }
        
        public int UploadSql(string alias, string fileName, long length, byte[] fileByteStream) {
            UploadSqlRequest inValue = new UploadSqlRequest(alias, fileName, length, fileByteStream);
            UploadSqlResponse retVal = this.UploadSql(inValue);
            return retVal.UploadSqlResult;
        }
        
        public static Binding CreateDefaultBinding() {
            CustomBinding result = new CustomBinding();
            result.Elements.Add(new TextMessageEncodingBindingElement(MessageVersion.Soap11, System.Text.Encoding.UTF8));
            result.Elements.Add(new HttpTransportBindingElement());
            return result;
        }
        
        private void addProtectionRequirements(System.ServiceModel.Channels.Binding binding) {
            if (IsSecureMessageBinding(binding)) {
                System.ServiceModel.Security.ChannelProtectionRequirements requirements = new System.ServiceModel.Security.ChannelProtectionRequirements();
                CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/GetServerVersion", requirements.IncomingSignatureParts, true);
                CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/GetServerVersion", requirements.IncomingEncryptionParts, true);
                CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/CreateSqlCeDB", requirements.IncomingSignatureParts, true);
                CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/CreateSqlCeDB", requirements.IncomingEncryptionParts, true);
                CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/CreateSQLiteDB", requirements.IncomingSignatureParts, true);
                CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/CreateSQLiteDB", requirements.IncomingEncryptionParts, true);
                CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/GetAliasList", requirements.IncomingSignatureParts, true);
                CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/GetAliasList", requirements.IncomingEncryptionParts, true);
                CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/ExecuteSql", requirements.IncomingSignatureParts, true);
                CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/ExecuteSql", requirements.IncomingEncryptionParts, true);
                CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/ExecuteSp", requirements.IncomingSignatureParts, true);
                CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/ExecuteSp", requirements.IncomingEncryptionParts, true);
                CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/GetDataTable", requirements.IncomingSignatureParts, true);
                CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/GetDataTable", requirements.IncomingEncryptionParts, true);
                CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/GetDataSet", requirements.IncomingSignatureParts, true);
                CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/GetDataSet", requirements.IncomingEncryptionParts, true);
                CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/UploadSql", requirements.IncomingSignatureParts, true);
                CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/UploadSql", requirements.IncomingEncryptionParts, true);
                
                if ((binding.MessageVersion.Addressing == System.ServiceModel.Channels.AddressingVersion.None)) {
                    CFClientBase<IZentraleService>.ApplyProtection("*", requirements.OutgoingSignatureParts, true);
                    CFClientBase<IZentraleService>.ApplyProtection("*", requirements.OutgoingEncryptionParts, true);
                }
                else {
                    CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/GetServerVersionResponse", requirements.OutgoingSignatureParts, true);
                    CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/GetServerVersionResponse", requirements.OutgoingEncryptionParts, true);
                    CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/CreateSqlCeDBResponse", requirements.OutgoingSignatureParts, true);
                    CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/CreateSqlCeDBResponse", requirements.OutgoingEncryptionParts, true);
                    CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/CreateSQLiteDBResponse", requirements.OutgoingSignatureParts, true);
                    CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/CreateSQLiteDBResponse", requirements.OutgoingEncryptionParts, true);
                    CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/GetAliasListResponse", requirements.OutgoingSignatureParts, true);
                    CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/GetAliasListResponse", requirements.OutgoingEncryptionParts, true);
                    CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/ExecuteSqlResponse", requirements.OutgoingSignatureParts, true);
                    CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/ExecuteSqlResponse", requirements.OutgoingEncryptionParts, true);
                    CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/ExecuteSpResponse", requirements.OutgoingSignatureParts, true);
                    CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/ExecuteSpResponse", requirements.OutgoingEncryptionParts, true);
                    CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/GetDataTableResponse", requirements.OutgoingSignatureParts, true);
                    CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/GetDataTableResponse", requirements.OutgoingEncryptionParts, true);
                    CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/GetDataSetResponse", requirements.OutgoingSignatureParts, true);
                    CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/GetDataSetResponse", requirements.OutgoingEncryptionParts, true);
                    CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/UploadSqlResponse", requirements.OutgoingSignatureParts, true);
                    CFClientBase<IZentraleService>.ApplyProtection("http://tempuri.org/IZentraleService/UploadSqlResponse", requirements.OutgoingEncryptionParts, true);
                }

                Parameters.Add(requirements);
            }
        }
    }
}
