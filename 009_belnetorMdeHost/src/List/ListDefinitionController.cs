/*
 * Returns one list definition by id for a named connection, with its Data filled by running that
 * definition on the same database connection; exceptions are rethrown unchanged.
 */
using System;
using System.Collections.Generic;
using System.Security.Cryptography;
using System.Web;
using System.Web.Http;
using belnetor.Shared.Data;
using System.Web.Http.Description;
using belnetor.Shared.Data.ERP;
using belnetor.Shared.Tools;
using Newtonsoft.Json;

namespace belnetor.Mde.Host.List
{
  [RoutePrefix("api/mde/listDefinitions")]
  public class ListDefinitionController : ApiController
  {
    [Route("{connName}/{listId}")]
    [HttpGet]
    public ListDefinitionItem Get(string connName, int listId)
    {
      try
      {
        var dbconnection = ConnectionsManager.Instance.GetDbConnection(connName);
        var item = ListDefinitionData.Get(dbconnection, listId);
        // GetData needs the loaded definition, so it must run after Get, and its rows are stored
        // on the item that is returned.
        item.Data = ListDefinitionData.GetData(dbconnection, item);
        return item;
      }
      catch (Exception)
      {
        throw;
      }
    }
  }
}
