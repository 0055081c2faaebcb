/*
 * Wraps one shared WCF client for the central service in static methods that turn service failures
 * into messages, log entries and null, 0 or -1 results instead of exceptions. Init stores the URL
 * and credential type and builds the binding, an optional process-wide web proxy and the client,
 * so it has to run before any call; until then each call fails on the null client and takes its
 * error path. The data methods receive compressed XML bytes, decompress them with Compressor and
 * load them into a DataSet or DataTable. On failure most of them call IsOnline, which costs one
 * more round trip, to choose between message 5211 when the server answers and 5208 when it does
 * not.
 */
using System;
using System.ServiceModel; 
using System.Data;
using System.Data.SqlClient;
using System.Net;
using System.Collections.Generic;

namespace belnetor.MDE.Device.App
{
   public static class ZentraleServiceManager
   { 
      /// <summary>
      /// Basic switches init to transport security with a client certificate; any other value
      /// leaves the binding without security settings.
      /// </summary>
      static HttpClientCredentialType _mdeHttpClientCredentialType = HttpClientCredentialType.None;
      static string _url = string.Empty;
      /// <summary>
      /// Replaced on each Init; every method calls the service through this client.
      /// </summary>
      static ZentraleServiceClient _proxy;

      static HttpWebRequest _webRequest = null;

      public static void Init(string url, HttpClientCredentialType mdeHttpClientCredentialType, string certThumbprint, bool mitProxy, string proxyIp, string proxyPort, string proxyUser, string proxyPassword)
      {
         _url = url;
         _mdeHttpClientCredentialType = mdeHttpClientCredentialType;

         init(certThumbprint,mitProxy,proxyIp,proxyPort,proxyUser,proxyPassword);
      }

      /// <summary>
      /// A GetServerVersion call that completes counts as online. Any exception gives false and
      /// logs its message together with the inner exception's message.
      /// </summary>
      public static bool IsOnline()
      {
         bool ergBool = true;
         try
         {
            _proxy.GetServerVersion();
         }
         catch (Exception ex)
         {
            ergBool = false;
            string Str = string.Empty;

            Str = ex.Message;
            if ((ex.InnerException != null) && (ex.InnerException.Message != string.Empty))
               Str += "\n" + ex.InnerException.Message;

            Log.Save(Str);
         }
         return ergBool;
      }

      /// <summary>
      /// Returns the empty string on failure and puts the error text into messageError; on success
      /// messageError is empty.
      /// </summary>
      public static string ServerVersion(out string messageError)
      {
         string Version = string.Empty;
         messageError = string.Empty;
         try
         {
            Version = _proxy.GetServerVersion();
         }
         catch(Exception ex)
         {
            Version = string.Empty;
            string Str = string.Empty;

            Str = ex.Message;
            if ((ex.InnerException != null) && (ex.InnerException.Message != string.Empty))
               Str += "\n" + ex.InnerException.Message;

            messageError = Str;
            Log.Save(Str);
         }
         return Version;
      }

      /// <summary>
      /// Returns the service's result, or -1 on failure after resetting the wait cursor and showing
      /// 5211 or 5208 based on a fresh IsOnline check.
      /// </summary>
      public static int ExecuteSql(string alias, string sql)
      {
         int ErgInt = 0;
         try
         {
            ErgInt = _proxy.ExecuteSql(alias, sql);
         }
         catch (Exception ex)
         {
            ErgInt = -1;
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
            string Str = string.Empty; ;
            Str = ex.Message + "\n" + ex.StackTrace;
            if ((ex.InnerException != null) && (ex.InnerException.Message != string.Empty))
               Str += "\n" + ex.InnerException.Message;

            if (IsOnline())
               Messages.ZeigeMeldung(5211);
            else
               Messages.ZeigeMeldung(5208);

            Log.Save(Str);
         }
         
         return ErgInt;
      }
      
      public static DataSet ExecuteSp(string alias, string storageProcedure, List<SqlParameter> parameters)
      {
         DataSet ErgDataSet = null;
         try
         {
            // A null parameters list throws here inside the try and takes the failure path.
            byte[] compressedBytes = _proxy.ExecuteSp(alias, storageProcedure, parameters.ToArray());

            // A null payload returns null without any message; a failure also returns null but
            // shows a message.
            if (compressedBytes == null)
                return null;

            // After decompression the stream is rewound and read as XML into a DataSet with its
            // tables.
            byte[] dataBytes = Compressor.Decompress(compressedBytes);
            ErgDataSet = new DataSet();
            System.IO.MemoryStream m = new System.IO.MemoryStream(dataBytes);
            m.Position = 0;
            ErgDataSet.ReadXml(m);
            m.Close();
         }
         catch (Exception ex)
         {
            ErgDataSet = null;
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
            string Str = string.Empty; ;
            Str = ex.Message + "\n" + ex.StackTrace;
            if ((ex.InnerException != null) && (ex.InnerException.Message != string.Empty))
               Str += "\n" + ex.InnerException.Message;

            if (IsOnline())
               Messages.ZeigeMeldung(5211);
            else
               Messages.ZeigeMeldung(5208);

            Log.Save(Str);
         }

         return ErgDataSet;
      }

      public static DataTable GetDataTable(string alias, string query, string table)
      {
         DataTable datatable = null;
         try
         {
            byte[] compressedBytes = _proxy.GetDataTable(alias, query, table);

            if (compressedBytes == null)
               return null;

            
            // Same handling as ExecuteSp, but the XML is read into a single DataTable.
            byte[] dataBytes = Compressor.Decompress(compressedBytes);
            datatable = new DataTable();
            System.IO.MemoryStream m = new System.IO.MemoryStream(dataBytes);
            m.Position = 0;
            datatable.ReadXml(m);
            m.Close();
         }
         catch (Exception ex)
         {
            datatable = null;
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
            string Str = string.Empty; ;
            Str = ex.Message + "\n" + ex.StackTrace;
            if ((ex.InnerException != null) && (ex.InnerException.Message != string.Empty))
               Str += "\n" + ex.InnerException.Message;

            if (IsOnline())
               Messages.ZeigeMeldung(5211);
            else
               Messages.ZeigeMeldung(5208);


            Log.Save(Str);
         }

         return datatable;
      }

      public static DataSet GetDataSet(string alias, string query, string table)
      {
         DataSet dataset = null;
         try
         {
            byte[] compressedBytes = _proxy.GetDataSet(alias, query, table);

            if (compressedBytes == null)
               return null;

            
            // Same handling as ExecuteSp for a general query.
            byte[] dataBytes = Compressor.Decompress(compressedBytes);
            dataset = new DataSet();
            System.IO.MemoryStream m = new System.IO.MemoryStream(dataBytes);
            m.Position = 0;
            dataset.ReadXml(m);
            m.Close();
         }
         catch (Exception ex)
         {
            dataset = null;
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
            string Str = string.Empty; ;
            Str = ex.Message + "\n" + ex.StackTrace;
            if ((ex.InnerException != null) && (ex.InnerException.Message != string.Empty))
               Str += "\n" + ex.InnerException.Message;

            if (IsOnline())
               Messages.ZeigeMeldung(5211);
            else
               Messages.ZeigeMeldung(5208);

            Log.Save(Str);
         }
         
         return dataset;
      }

      /// <summary>
      /// Copies the service's alias array into a list. On any failure it returns null, not an empty
      /// list.
      /// </summary>
      public static List<string> GetSyncWcfAliaceList()
      {
         List<string> aliaseList = new List<string>();
         try
         {
            string[] tmpAliaseList = _proxy.GetAliasList();

            for (int i = 0; i < tmpAliaseList.Length; i++)
            {
               aliaseList.Add(tmpAliaseList[i]);
            }
         }
         catch (EndpointNotFoundException ex)
         {
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
            string Str = string.Empty; ;

            aliaseList = null;
            Messages.ZeigeMeldung(5208);

            if ((ex.InnerException != null) && (ex.InnerException.Message != string.Empty))
               Str = ex.InnerException.Message;
            else
            {
               Str = ex.Message;

               if ((ex.InnerException != null) && (ex.InnerException.Message != string.Empty))
                  Str += "\n" + ex.InnerException.Message;
            }

            Log.Save(Str);
         }
         catch (Exception ex)
         {
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
            string Str = string.Empty; ;

            aliaseList = null;
            Str = ex.Message + "\n" + ex.StackTrace;

            if ((ex.InnerException != null) && (ex.InnerException.Message != string.Empty))
               Str += "\n" + ex.InnerException.Message;

            System.Windows.Forms.MessageBox.Show(ex.Message, "belnetor MDE", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand, System.Windows.Forms.MessageBoxDefaultButton.Button1);

            Log.Save(Str);
         }

         return aliaseList;
      }

      /// <summary>
      /// Returns the service's result, or 0 on failure because the variable keeps its initial value
      /// when the call throws; the error goes to a message box and the log.
      /// </summary>
      public static int UploadSql(string alias, string fileName, long length, byte[] fileByteStream)
      {
         int ErgInt = 0;
         try
         {
            ErgInt = _proxy.UploadSql(alias, fileName, length, fileByteStream);
         }
         catch (Exception ex)
         {
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
            string Str = string.Empty; ;

            Str = ex.Message + "\n" + ex.StackTrace;
            if ((ex.InnerException != null) && (ex.InnerException.Message != string.Empty))
               Str += "\n" + ex.InnerException.Message;

            System.Windows.Forms.MessageBox.Show(ex.Message, "belnetor MDE", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand, System.Windows.Forms.MessageBoxDefaultButton.Button1);
            Log.Save(Str);
         }


         return ErgInt;
      }



      /// <summary>
      /// Builds the binding and client from the values Init stored. _proxy is replaced only at the
      /// end, so an exception before that leaves the previous client in place and escapes Init.
      /// </summary>
      private static void init(string certThumbprint, bool mitProxy, string proxyIp, string proxyPort, string proxyUser, string proxyPassword)
      {
         BasicHttpBinding binding = new BasicHttpBinding();
         if (_mdeHttpClientCredentialType == HttpClientCredentialType.Basic)
         {
            binding.Security.Mode = BasicHttpSecurityMode.Transport;
            binding.Security.Transport.ClientCredentialType = HttpClientCredentialType.Certificate;
         }
         // Message and buffer limits are raised to Int32.MaxValue; under the binding's default
         // 65,536-byte limit, larger responses would fail. Receive waits up to 59 minutes and send
         // up to 10.
         binding.MaxReceivedMessageSize = System.Int32.MaxValue;
         binding.MaxBufferPoolSize = System.Int32.MaxValue;
         binding.MaxBufferSize = System.Int32.MaxValue;
         binding.ReceiveTimeout = new TimeSpan(0, 59, 00);
         binding.SendTimeout = new TimeSpan(0, 10, 00);

         if (mitProxy == true)
         {
            // The proxy URI is built for HTTP from host and port, and credentials are attached
            // only when a user name is given.
            Uri proxyUri = new Uri(string.Format("http://{0}:{1}", proxyIp, proxyPort));
            WebProxy proxy = new WebProxy(proxyUri);
            if (proxyUser != string.Empty)
            {
               proxy.Credentials = new NetworkCredential(proxyUser, proxyPassword);
            }
            // The binding uses the default web proxy, and GlobalProxySelection.Select makes the
            // proxy built here that default for the whole process, other HTTP requests included.
            binding.ProxyAddress = null;
            binding.UseDefaultWebProxy = true;
            //http://msdn.microsoft.com/de-de/library/sbx6b839(v=VS.90).aspx
            //http://msdn.microsoft.com/en-us/library/system.net.webproxy.useroverride%28v=vs.90%29.aspx
            GlobalProxySelection.Select = proxy;
         }

         EndpointAddress address = new EndpointAddress(_url);       
         ZentraleServiceClient proxyClient = new ZentraleServiceClient(binding, address);

         if (_mdeHttpClientCredentialType == HttpClientCredentialType.Basic)
         {
            // Runs only for Basic, to go with the transport security set above: the client
            // certificate is looked up by thumbprint in the current user's personal store.
            proxyClient.ClientCredentials.ClientCertificate.SetCertificate(
               System.Security.Cryptography.X509Certificates.StoreLocation.CurrentUser,
               System.Security.Cryptography.X509Certificates.StoreName.My,
               System.Security.Cryptography.X509Certificates.X509FindType.FindByThumbprint,
               certThumbprint
               );
         }

         _proxy = null;
         _proxy = proxyClient;

      }

   }
}
