/*
 * Data shapes for a device activity message: an envelope naming the device, connection and event
 * type, wrapping an event with document ids, item details, quantity, batch entries and free
 * parameters.
 */
using System;
using System.Collections.Generic;

namespace belnetor.Mde.Host
{
  public class MdeActivityDto
  {
    public string mdeDevice;               
    public string connectionName;
    public MdeActivityEventType eventType;
    public MdeActivityEventDto activityEvent;
  }

  public class MdeActivityCharge
  {
    public string charge;
    public decimal menge;
    /// <summary>
    /// Starts at tick zero in UTC; the publisher replaces it with a looked-up expiry date when the
    /// event has an article number.
    /// </summary>
    public DateTime? mhd = new DateTime(0, DateTimeKind.Utc);
  }

  public class MdeActivityEventDto
  {
    public string mdeMaschineId;
    public int mdeSessionId;
    public long mdeBelId;
    public int mdeBelPosId;
    public int listId;
    private Dictionary<string,object> _params;
    /// <summary>
    /// Created on first read, so the getter never returns null, even when the posted JSON omitted
    /// it or set it to null.
    /// </summary>
    public Dictionary<string,object> parameters { get { if (_params == null) _params = new Dictionary<string,object>(); return _params; } set { _params = value; } }
    private List<MdeActivityCharge> _chargen;
    public List<MdeActivityCharge> chargen { get { if (_chargen == null) _chargen = new List<MdeActivityCharge>(); return _chargen; } set { _chargen = value; } }
    /// <summary>
    /// Filled by the publisher with a Base64 form of parameters just before sending.
    /// </summary>
    public string parametersEncoded;
    public string artikelnummer;
    public int auspraegungId;
    public long versandeinheit;
    public string nveString;
    public Int16 belegJahr;
    public int waageId;
    public decimal menge;
    public string message;
  }
}
