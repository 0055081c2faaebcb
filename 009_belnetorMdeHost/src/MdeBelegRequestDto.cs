/*
 * Request fields identifying one device document: connection, ManId, machine and document id.
 */
using System;
using System.Web;

namespace belnetor.Mde.Host
{
  public class MdeBelegRequestDto
  {
    public string connectionName;
    public Int16 manId;
    public string machineId;
    public long mdeBelId;
  }
}
