/*
 * Dispatches a library call by function name to a license edit or license validity check for the
 * current Mandant, using the Security API with fixed arguments. Each check gathers messages in an
 * ApplicationStateInfo, then joins, logs and throws them, and catches and logs that exception in
 * the same method. Execute returns an empty string unless an exception escapes.
 */
using System;
using System.ComponentModel;

using Sagede.OfficeLine.Engine;
using Sagede.OfficeLine.Shared;
using belnetor.Sage100.Integration;

namespace belnetor.Sage100.Wawi.WiederBelege.RealTimeData.AppLibaryCall
{
  public class AppLibraryCallSecurity : AppLibraryExecuteBase
  {
    protected override string Execute()
    {
      TraceLog.LogVerbose("AppLibaryCall.Execute BEGIN");
      try
      {
        // Function names other than these two cases fall through and return an empty string.
        switch (this.FunctionName)
        {
          case "SecurityLicenseEdit":
            this.LicenseEdit(this.Mandant);
            break;

          case "SecurityLicenseIsValid":
            this.LicenseIsValid(this.Mandant);
            break;
        }
        return string.Empty;
      }
      catch (Exception ex)
      {
        return ex.Message;
      }
    }

    private void LicenseEdit(Mandant mandant)
    {
      TraceLog.LogVerbose("AppLibraryCallSecurity.SecurityLicenseEdit BEGIN");
      try
      {
        ApplicationStateInfo stateInfo = new ApplicationStateInfo();
        Security.LicenseEdit(mandant, (short)6, "wiederkehrende Belege", (short)2, true, false, stateInfo);
        // Any state item counts as failure; the descriptions are joined with a newline after each.
        if (stateInfo.Count > 0)
        {
          string msg = string.Empty;
          stateInfo.ForEach<ApplicationStateInfoItem>(p => msg += p.Description + "\n");
          TraceLog.LogError(msg);
          throw new Exception(msg);
        }
      }
      catch (System.Exception ex)
      {
        TraceLog.LogException(ex);
      }
    }

    private void LicenseIsValid(Mandant mandant)
    {
      TraceLog.LogVerbose("AppLibraryCallSecurity.LicenseIsValid BEGIN");
      try
      {
        ApplicationStateInfo stateInfo = new ApplicationStateInfo();
        Security.LicValid(mandant, (short)6, "wiederkehrende Belege", (short)2, true, false, false, stateInfo);
        if (stateInfo.Count > 0)
        {
          // Sets _Canceled before throwing, so the caller still sees the flag after the catch
          // below logs the exception.
          this.MacroTempVars["_Canceled"] = (object)true;
          string msg = string.Empty;
          stateInfo.ForEach<ApplicationStateInfoItem>(p => msg += p.Description + "\n");
          TraceLog.LogError(msg);
          throw new Exception(msg);
        }
      }
      catch (System.Exception ex)
      {
        TraceLog.LogException(ex);
      }
    }
  }
}
