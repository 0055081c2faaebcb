/*
 * Converts between a charge main container and a ChargeMainDataContainer through two DCM
 * callbacks, both arriving with an unknown list id and told apart by list name, ignoring case. One
 * name runs FillDataContainer and the other runs FillBo. Each takes the Mandant, the context's
 * DataContainer cast to ChargeMainDataContainer, and the charge main container, all read from the
 * same proxy context. Entry returns true only when one of the two names matched. Failures are
 * logged, then reported through the Errors parameter with a false result when that entry exists,
 * or rethrown otherwise.
 */
using belnetor.Sage100.Wawi.RENROZO.Chargen.RealTimeData.DataContainers.Charge;
using belnetor.Sage100.Wawi.RENROZO.Chargen.RealTimeData.DCM;
using belnetor.Sage100.Wawi.Waage.RENROZO.Helper;
using belnetor.Sage100.Wawi.Waage.RENROZO.RealTimeData.DataContainers.Charge;
using Sagede.OfficeLine.Engine;
using Sagede.OfficeLine.Shared;
using Sagede.OfficeLine.Shared.Customizing;
using Sagede.Settings.OfficeLine.ConfigurationService;
using System;
using System.Diagnostics;

namespace belnetor.Sage100.Wawi.Waage.RENROZO.DCM
{
    public class DcmProxyHandler : IDcmCallback
    {
        public bool Entry(IDcmContext context)
        {
            DcmContextEngine2 dcmContext = null;
            try
            {
                // A context that is not a DcmContextEngine2 leaves this null, which tells the
                // catch block not to report through ParameterBag.
                dcmContext = context as DcmContextEngine2;
                switch (context.ListId)
                {
                    case DcmDefinitionManager.DcmListId.Unknown:
                        {
                            if (string.Equals(context.Listname, "belnetorChargeMainContainerProxyChargeToContainer", StringComparison.InvariantCultureIgnoreCase))
                            {
                                DcmContextChargeMainContainerProxy dcmContextCharge = context as DcmContextChargeMainContainerProxy;
                                ChargeToContainer(dcmContextCharge);
                                return true;
                            }
                            // This is checked only when the first name does not match; each branch
                            // returns at once, so at most one conversion runs per call.
                            if (string.Equals(context.Listname, "belnetorChargeMainContainerProxyContainerToCharge", StringComparison.InvariantCultureIgnoreCase))
                            {
                                DcmContextChargeMainContainerProxy dcmContextCharge = context as DcmContextChargeMainContainerProxy;
                                ContainerToCharge(dcmContextCharge);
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
                // The call returns false instead of throwing only when there is an engine context
                // and its Errors entry is a non-null ApplicationStateInfo; in every other case the
                // exception propagates to the caller.
                if (((dcmContext != null) && dcmContext.ParameterBag.ExistParameter("Errors")) && (dcmContext.ParameterBag.ObjectValues["Errors"] != null))
                {
                    ApplicationStateInfo applicationStateInfo = (ApplicationStateInfo)dcmContext.ParameterBag.ObjectValues["Errors"];
                    if (applicationStateInfo != null)
                    {
                        var message = CommonSettings.IsDebugMode ? string.Format("Message: {0} | StackTrace: {1}", ex.Message, ex.StackTrace) : ex.Message;
                        applicationStateInfo.AppendError(25020, message);
                        return false;
                    }
                    throw;
                }
                throw;
            }
        }

        private static void ChargeToContainer(DcmContextChargeMainContainerProxy dcmContextCharge)
        {
            try
            {
                // When DataContainer is of another type, the as-cast passes null on to the helper
                // unchanged.
                ChargeMainDataContainer o = dcmContextCharge.DataContainer as ChargeMainDataContainer;

                ChargeMainDataContainerHelper.FillDataContainer(dcmContextCharge.Mandant, 
                    o,
                    dcmContextCharge.ChargeMainContainer);

                // This assertion fails in debug builds whenever the fill completes and shows the
                // list name; release builds drop the call.
                Debug.Assert(false, "Waage DCM " + dcmContextCharge.Listname);
            }
            catch (Exception ex)
            {
                TraceLog.LogException(ex);
                throw;
            }
        }

        private static void ContainerToCharge(DcmContextChargeMainContainerProxy dcmContextCharge)
        {
            try
            {
                ChargeMainDataContainer o = dcmContextCharge.DataContainer as ChargeMainDataContainer;

                // Takes the same three arguments as ChargeToContainer but passes them to FillBo
                // instead of FillDataContainer.
                ChargeMainDataContainerHelper.FillBo(
                    dcmContextCharge.Mandant,
                    o,
                    dcmContextCharge.ChargeMainContainer);

                Debug.Assert(false, "Waage DCM " + dcmContextCharge.Listname);
            }
            catch (Exception ex)
            {
                // Rethrown so that Entry can log it again and decide whether to record it or
                // propagate it.
                TraceLog.LogException(ex);
                throw;
            }
        }
    }
}
