/*
 * Returns the target documents a machine may work on for one document type. The parameters route
 * segment is decoded from Base64 into a dictionary, whose mdeBelegkennzeichen selects the list
 * definition. That definition's own filter is then extended with tenant, type and lock conditions
 * and run with bound parameters.
 */
using System;
using System.Data;
using System.Linq;
using System.Text;
using System.Web;
using System.Web.Http;
using belnetor.Shared.Data;
using belnetor.Shared.Tools;

namespace belnetor.Mde.Host
{
  [RoutePrefix("api/mde/sollBelege")]
  public class SollBelegeController : ApiController
  {
    [Route("{connName}/{machineId}/{parameters}")]
    [HttpGet]
    public ListDefinitionItem Get(string connName, string machineId, string parameters)
    {
      try
      {
        var dataConnection = ConnectionsManager.Instance.GetDataConnection(connName);
        var dbConnection = dataConnection.GetDbConnection();
        var queryParams = StringBase64Helper.InitParametersFromBase64(parameters);
        // A missing or empty type, or a type without a list definition (id 0), ends in
        // ArgumentNullException, which is rethrown to the caller.
        if (!queryParams.ContainsKey("mdeBelegkennzeichen")) throw new ArgumentNullException("mdeBelegkennzeichen");
        var mdeBelegarten = (string) queryParams["mdeBelegkennzeichen"];
        if(string.IsNullOrEmpty(mdeBelegarten)) throw new ArgumentNullException("mdeBelegkennzeichen");
        var listId = ListDefinitionData.GetListIdForMdeBeleg(dbConnection, mdeBelegarten);
        if(listId == 0) throw new ArgumentNullException("listId");
        var item = ListDefinitionData.Get(dbConnection, listId);
        var clause = new StringBuilder(" mandant = @manId");
        clause.Append(" and MdeBelegkennzeichen = @mdeBelegkennzeichen ");
        // Unlocked rows pass, and so do locked rows whose InBearbeitung contains this machine id;
        // for example, machine M2 sees a row locked with 'M1,M2' but not one locked with 'M1'.
        clause.Append(" AND ((SperrStatus = 0) OR (SperrStatus = 1 AND InBearbeitung like '%' + @machineId + '%'))");
        clause.Append(" AND (MdeBelegkennzeichen = @mdeBelegkennzeichen)");
        // ISNULL lets rows with no InBearbeitung pass, by comparing the machine id with itself.
        clause.Append(" AND (ISNULL(InBearbeitung, @machineId) like '%' + @machineId + '%')");
        clause.Append(" ORDER BY Referenznummer, Matchcode");
        // Joins with " and " only when the definition already has a filter; the appended text ends
        // in ORDER BY, so it has to stay the last part of the clause.
        if (!string.IsNullOrWhiteSpace(item.Clause)) item.Clause += " and ";
        item.Clause += clause.ToString();
        // The anonymous object's property names match the @manId, @mdeBelegkennzeichen and
        // @machineId placeholders in the clause.
        item.Data = ListDefinitionData.GetData(dbConnection, item, new { manId = dataConnection.ManId, mdeBelegkennzeichen = mdeBelegarten, machineId });
        return item;
      }
      catch (Exception)
      {
        throw;
      }
    } 
  }
}
