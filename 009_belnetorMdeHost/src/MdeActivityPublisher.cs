/*
 * Pushes device activity events to the hub group named after each device and remembers the latest
 * event for each device. Publish encodes the parameters to Base64, fills in expiry dates for the
 * batch entries of an article, stores the event as the device's last one, then sends it. Nothing
 * happens while no subscription has stored the client set, or when the event body is missing.
 */
using System.Collections.Generic;
using belnetor.Shared.Data;
using belnetor.Shared.Tools;

namespace belnetor.Mde.Host
{
  public class MdeActivityPublisher
  {
    private MdeActivityContextHolder _contextHolder;
    /// <summary>
    /// Keyed by device name; every access locks the dictionary itself, because requests and hub
    /// calls can reach it at the same time.
    /// </summary>
    private Dictionary<string, MdeActivityDto> _lastActivities;

    private void PreprocessActivity(MdeActivityDto mdeActivityItem)
    {
      // The expiry lookup needs an article number; without one, the batch dates stay as they were
      // posted.
      if (string.IsNullOrWhiteSpace(mdeActivityItem.activityEvent.artikelnummer)) return;
      var u = ConnectionsManager.Instance.GetDataConnection(mdeActivityItem.connectionName);
      foreach (var mdeActivityCharge in mdeActivityItem.activityEvent.chargen)
      {
        // Runs one query per batch entry, keyed by the connection's ManId, the article, the
        // variant id and the batch number.
        mdeActivityCharge.mhd = ChargeData.GetVerfallsdatum(u.GetDbConnection(), null, u.ManId, mdeActivityItem.activityEvent.artikelnummer, mdeActivityItem.activityEvent.auspraegungId, mdeActivityCharge.charge);
      }
    }

    private void SaveLastActivity(MdeActivityDto activityItem)
    {
      lock (_lastActivities)
      {
        if (!_lastActivities.ContainsKey(activityItem.mdeDevice))
        {
          _lastActivities.Add(activityItem.mdeDevice, activityItem);
        }
        else
        {
          _lastActivities[activityItem.mdeDevice] = activityItem;
        }
      }
    }

    public MdeActivityDto LastActivity(string mdeDevice)
    {
      lock (_lastActivities)
      {
        if (_lastActivities.ContainsKey(mdeDevice)) return _lastActivities[mdeDevice];
      }
      // Not stored here: a device with no history gets a fresh placeholder with an empty event on
      // each call, which Publish then accepts and stores.
      return new MdeActivityDto { mdeDevice = mdeDevice, eventType = MdeActivityEventType.noActivitySinceStart,
        activityEvent = new MdeActivityEventDto()};
    }

    public MdeActivityPublisher(MdeActivityContextHolder contextHolder)
    {
      _contextHolder = contextHolder;
      _lastActivities = new Dictionary<string, MdeActivityDto>();
    }

    public void Publish(MdeActivityDto mdeActivityItem)
    {
      // Before any subscription, the event is discarded entirely and does not update the
      // last-activity store.
      if (_contextHolder.MdeActivityHubClient == null) return;
      if (mdeActivityItem?.activityEvent == null) return;
      if (mdeActivityItem.activityEvent.parameters != null)
      {
        mdeActivityItem.activityEvent.parametersEncoded = StringBase64Helper.ConvertParametersToBase64(mdeActivityItem.activityEvent.parameters);
      }

      PreprocessActivity(mdeActivityItem);
      SaveLastActivity(mdeActivityItem);

      // Group names are the device names passed to Subscribe, so only connections subscribed to
      // this device receive the event.
      _contextHolder.MdeActivityHubClient.Group(mdeActivityItem.mdeDevice).NewActivity(mdeActivityItem);
    }
  }
      
  /// <summary>
  /// Of these values, this code creates only noActivitySinceStart itself; the others arrive with
  /// posted events.
  /// </summary>
  public enum MdeActivityEventType
  {
    noActivitySinceStart,
    sollBelegList,
    sollBeleg,
    sollPosition,
    selectSollPositionMenge,
    initWaage,
    sollBelegDone,
    sollBelegDelete,
    sollBelegPositionDelete,
    message
  }                                       

  public interface IMdeActivityClient
  {
    void NewActivity(MdeActivityDto activity);
  }
}
