/*
 * Handles a DCM callback that arrives with an unknown list id. When the list name matches the
 * charge main container load event (compared ignoring case), it loads packaging orders and
 * packaging statistics for the context's Mandant into the charge main container. Entry returns
 * true only in that case and false for every other call. Exceptions are logged; if the context
 * carries a non-null Errors entry, they become an error entry and a false result, otherwise they
 * are rethrown.
 */
using belnetor.Sage100.Wawi.RENROZO.Chargen.DCM;
using belnetor.Sage100.Wawi.Waage.RENROZO.Helper;
using Sagede.OfficeLine.Engine;
using Sagede.OfficeLine.Shared;
using Sagede.OfficeLine.Shared.Customizing;
using Sagede.Settings.OfficeLine.ConfigurationService;
using System;
using System.Diagnostics;

namespace belnetor.Sage100.Wawi.Waage.RENROZO.DCM
{
    public class DcmHandler : IDcmCallback
    {
        public bool Entry(IDcmContext context)
        {
            DcmContextEngine dcmContext = null;
            try
            {
                // The as-cast gives null for any other context type, and the catch block checks
                // for that null before touching ParameterBag.
                dcmContext = context as DcmContextEngine;
                switch (context.ListId)
                {
                    case DcmDefinitionManager.DcmListId.Unknown:
                        {
                            if (string.Equals(context.Listname, "belnetorChargeMainContainerLoad", StringComparison.InvariantCultureIgnoreCase))
                            {
                                // If the context is another type this yields null, and the failure
                                // inside LoadChargeMainContainer ends up in the catch below.
                                DcmContextChargeMainContainer dcmContextCharge = context as DcmContextChargeMainContainer;
                                LoadChargeMainContainer(dcmContextCharge);
                                return true;
                            }
                            break;
                        }
                    default:
                        break;
                }
                return false;
            }
            catch (Exception ex)
            {
                TraceLog.LogException(ex);
                if (((dcmContext != null) && dcmContext.ParameterBag.ExistParameter("Errors")) && (dcmContext.ParameterBag.ObjectValues["Errors"] != null))
                {
                    ApplicationStateInfo applicationStateInfo = (ApplicationStateInfo)dcmContext.ParameterBag.ObjectValues["Errors"];
                    if (applicationStateInfo != null)
                    {
                        // In debug mode the stored text reads "Message: <msg> | StackTrace:
                        // <trace>"; otherwise only the exception message is kept.
                        var message = CommonSettings.IsDebugMode ? string.Format("Message: {0} | StackTrace: {1}", ex.Message, ex.StackTrace) : ex.Message;
                        applicationStateInfo.AppendError(25020, message);
                        return false;
                    }
                    throw;
                }
                throw;
            }
        }

        private static void LoadChargeMainContainer(DcmContextChargeMainContainer dcmContextCharge)
        {
            try
            {
                // Orders are loaded before statistics, and both calls get the same Mandant and
                // container.
                VerpackungHelper.LoadVerpackungVOrders(dcmContextCharge.Mandant, dcmContextCharge.ChargeMainContainer);
                VerpackungHelper.LoadVerpackungVStatistik(dcmContextCharge.Mandant, dcmContextCharge.ChargeMainContainer);
            }
            catch (Exception ex)
            {
                // Rethrown after logging, so Entry logs it again and may turn it into an Errors
                // entry.
                TraceLog.LogException(ex);
                throw;
            }
        }
    }
}
