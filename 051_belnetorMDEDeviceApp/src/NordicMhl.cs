/*
 * Drives the handheld's RFID reader through the NORDIC_MHL driver. The constructor opens the
 * driver and sets the tag type. Each Begin runs one inventory on the caller's thread and leaves
 * the distinct serial strings read in SGTINS. End closes the driver handle.
 */
using System;
using System.Collections.Generic;
using NORDIC_MHL;

namespace belnetor.MDE.Device.App
{
    namespace RFID
    {
        class NordicMhl
        {
            const int INVALID_HANDLE_VALUE = (int)-1;
            public List<string> SGTINS;
            NORDIC_MHL.MHL MhlCore = new NORDIC_MHL.MHL();
            private int hRfid;

            public NordicMhl()
            {
                SGTINS = new List<string>();
                try
                {
                    // If OpenDrv throws, the error is logged and rethrown as a new Exception with
                    // only the message. An INVALID_HANDLE_VALUE result does not throw, so the tag
                    // type is set only when the handle is valid.
                    hRfid = MhlCore.OpenDrv("RFID");
                }
                catch (System.Exception ex)
                {
                    Log.Save("NordicMhl()\n" + ex.Message);
                    throw new Exception(ex.Message);
                }

                if ((int)hRfid != INVALID_HANDLE_VALUE)
                {
                    MhlCore.SetString(hRfid, "RFID.TagType", "EPC C1G2");
                }
            }

            public void Begin()
            {
                performScan();
            }

            public void End()
            {
                if ((int)hRfid != INVALID_HANDLE_VALUE)
                {
                    MhlCore.CloseDrv(hRfid);
                }
            }


            private void performScan()
            {
                // A new list is created for each pass, so SGTINS holds only the tags seen in the
                // latest inventory.
                SGTINS = new List<string>();
                scannerWorkerThreadFunction();
            }


            private void scannerWorkerThreadFunction()
            {
                uint execError = 0;
                int tagsCount = 0;

                // Runs synchronously despite its name. It reads the error code and tag count after
                // the inventory, and reads serials only when at least one tag was found and no
                // error was reported.
                MhlCore.Execute(hRfid, "RFID.Inventory");
                execError = MhlCore.GetDword(hRfid, "RFID.ExecError");
                tagsCount = MhlCore.GetInt(hRfid, "RFID.TagsCount");
                if (tagsCount > 0 && execError == 0)
                {
                    MhlCore.GetBin(hRfid, "RFID.IdList");

                    for (uint i = 0; i < tagsCount; i++)
                    {
                        // Selects tag i before reading its serial string, so each GetString call
                        // returns that tag's serial.
                        MhlCore.SetDword(hRfid, "RFID.CurrentId", i);
                        string seriell = MhlCore.GetString(hRfid, "RFID.SerialString");
                        SetSgtin(seriell);
                    }
                }
            }

            private void SetSgtin(string sgtin)
            {
                // Tags reported twice in one inventory are kept once.
                if (SGTINS.Contains(sgtin))
                    return;

                SGTINS.Add(sgtin);
            }

        }
    }
}
