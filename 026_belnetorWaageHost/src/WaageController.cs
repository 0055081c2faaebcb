/*
 * Exposes a Web API under api/waage for listing a mandant's scales and building a scale
 * configuration. Requests go through WaageData, which resolves connections by name from
 * ConnectionsManager, queries tables with Dapper and loads a scale object through
 * WaageProviderFactory. The config endpoint fills the returned DTO from that scale plus the
 * caller's required weight.
 */
using belnetor.Shared.Data;
using belnetor.Waage.Core;
using Dapper;
using System;
using System.Collections.Generic;
using System.Web.Http;

namespace belnetor.Waage.Host {
    public class WaageConfigDto {
        public decimal maxWeight;
        public string massUnit;
        public short decimals;
        public decimal weightRequired;
        public decimal minWeightRequired;
        public decimal maxWeightRequired;
        public int waageId;
    }

    /// <summary>
    /// Request body for the config endpoint; a waageId of 0 means the scale is looked up from
    /// machineId.
    /// </summary>
    public class WaageConfigRequest {
        public string connectionName;
        public string machineId;
        public int waageId;
        public string artikelnummer;
        public decimal weightRequired;
        public string massUnit;
    }

    [RoutePrefix("api/waage")]
    public class WaageController : ApiController {
        [Route("{connName}")]
        [HttpGet]
        public IHttpActionResult Get(string connName) {
            try {
                // Any failure while listing, such as an unknown connection name or a query error,
                // becomes a 400 response carrying the exception message.
                return Ok(WaageData.Get(connName));
            } catch (Exception ex) {
                return BadRequest(ex.Message);
            }
        }

        [Route("config")]
        [HttpPost]
        public IHttpActionResult GetWaageConfig(WaageConfigRequest request) {
            if (request == null)
                return null;

            return Ok(WaageData.GetWaageConfig(request));
        }
    }

    public class WaageData {
        public static int GetWaageId(string connName, string mashineId) {
            var conn = ConnectionsManager.Instance.GetDbConnection(connName);

            // Takes the scale from the newest protocol row for the machine, by highest
            // ProtokollId; with no matching row Dapper returns the default, 0.
            return conn.QueryFirstOrDefault<int>("select top 1 WaageId from abaWaageProtokoll where machineId = @mashineId order by ProtokollId desc", new { mashineId });
        }

        public static IEnumerable<object> Get(string connName) {
            var conn = ConnectionsManager.Instance.GetDataConnection(connName);
            var dbConn = ConnectionsManager.Instance.GetDbConnection(connName);

            // Scales are filtered by the data connection's mandant id, while the query runs on the
            // database connection for the same name.
            var list = dbConn.Query<dynamic>("select WaageId, Waage from abaWaage Where Mandant = @ManId", new { conn.ManId }, buffered: true);
            return list;
        }
        public static Waage.Core.Waage GetWaage(string connName, int waageId) {
            var conn = ConnectionsManager.Instance.GetDataConnection(connName);
            var dbConn = ConnectionsManager.Instance.GetDbConnection(connName);
            return WaageProviderFactory.GetWaage(conn.User, dbConn, conn.ManId, waageId);
        }

        public static WaageConfigDto GetWaageConfig(WaageConfigRequest request) {
            if (request == null)
                return null;

            // Only a zero id triggers the lookup, and the request object is updated in place so
            // the DTO reports the resolved id.
            if (request.waageId == 0)
                request.waageId = WaageData.GetWaageId(request.connectionName, request.machineId);

            Waage.Core.Waage waage;
            try {
                waage = GetWaage(request.connectionName, request.waageId);
            } catch (Exception) {
                throw;
            }

            if (waage == null)
                return null;

            // Decimals, unit and maximum weight come from the loaded scale; the required, minimum
            // and maximum required weights are all set to the requested weight, so a request of
            // 2.5 yields 2.5 for all three.
            var dto = new WaageConfigDto {
                decimals = waage.Decimalstellen,
                massUnit = waage.Masseneinheit,
                maxWeight = waage.MaxGewicht,
                weightRequired = request.weightRequired,
                minWeightRequired = request.weightRequired,
                maxWeightRequired = request.weightRequired,
                waageId = request.waageId
            };

            return dto;
        }
    }
}
