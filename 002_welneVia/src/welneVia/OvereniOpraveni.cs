/*
 * Verifies the add-in licence through a native library named by Application.LMS_DLL_NAME.
 * OvereniOpraveniFce loads the library and binds its exports to the delegates declared at the end.
 * It then checks through crc() that the file's CRC32 equals Application.LMS_DLL_CRC. Only after
 * that does it call LMS_Check, accepting only a true return with the expected reply number, and it
 * sets Application.isDemo from the licence type. Each failed step returns false, and exceptions
 * inside the checks are shown with a localized message.
 */
using System;
using System.Text;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.IO;



namespace WelneVia
{
    public class OvereniOpraveni
    {

        public bool OvereniOpraveniFce()
        {
            // The exports are resolved before the try block, so an exception while binding them
            // reaches the caller instead of the message below.
            IntPtr fH = NativeMethods.LoadLibrary(Application.LMS_DLL_NAME);
            IntPtr pProc = NativeMethods.GetProcAddress(fH, "LMS_Check");
            LMS_Check FuncCheck = (LMS_Check)Marshal.GetDelegateForFunctionPointer(
                                    pProc, typeof(LMS_Check));

            pProc = NativeMethods.GetProcAddress(fH, "LMS_GetLicStat");
            LMS_GetLicStat FuncGetLicStat = (LMS_GetLicStat)Marshal.GetDelegateForFunctionPointer(
                                    pProc, typeof(LMS_GetLicStat));

            pProc = NativeMethods.GetProcAddress(fH, "LMS_GetLicType");
            LMS_GetLicType FuncGetLicType = (LMS_GetLicType)Marshal.GetDelegateForFunctionPointer(
                                    pProc, typeof(LMS_GetLicType));

            pProc = NativeMethods.GetProcAddress(fH, "LMS_DEMO_Check");
            LMS_DEMO_Check FuncDemoCheck = (LMS_DEMO_Check)Marshal.GetDelegateForFunctionPointer(
                                    pProc, typeof(LMS_DEMO_Check));

            // Overwritten through the out parameter of LMS_Check; only the value it returns is
            // compared.
            ulong MagicNumber = 12345;
            try
            {
                // The checksum is tested first, so LMS_Check is called only when the library file
                // matches the stored CRC.
                if(crc())
                {
                    var info = Application.LocalizationManager.GetString("LMS licence", Application.currentCulture);
                    var appUrl = Application.LocalizationManager.GetString("LMS app url", Application.currentCulture);
                    // The info text and the product URL are localized strings passed straight to
                    // the native check. A false return gives false with no message from this
                    // method.
                    if (FuncCheck("Revit Tools 2015", "{00000000-0000-0000-0000-000000000000}", 8, info, out MagicNumber, appUrl))
                    {
                        if (MagicNumber == 54321)
                        {
                            int iStat = FuncGetLicStat();

                            int iType = FuncGetLicType();

                            // Licence type 3 sets the shared demo flag and every other type clears
                            // it, so the flag follows the last successful check.
                            if (iType == 3)
                            {
                                Application.isDemo = true;
                            }
                            else
                            {
                                Application.isDemo = false;
                            }
                            return true;
                        }
                        else
                        {
                            MessageBox.Show(Application.LocalizationManager.GetString("LMS Error", Application.currentCulture), "Revit Tools", MessageBoxButtons.OK, MessageBoxIcon.Error);
                            return false;
                        }
                    }
                    else
                    {
                        return false;
                    }
                }
                else
                {
                    return false;
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(Application.LocalizationManager.GetString("LMS Unknow Error", Application.currentCulture) + "\n" + ex.Message, "Revit Tools", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
            }
        }

        /// <summary>
        /// Reads the whole library file, computes its CRC32 with the table-driven routine and
        /// compares it with Application.LMS_DLL_CRC. A mismatch and a read failure each show a
        /// message and return false.
        /// </summary>
        private static bool crc()
        {
            try
            {
                Communication.IO.Tools.CRCTool crcTool = new Communication.IO.Tools.CRCTool();
                crcTool.Init(Communication.IO.Tools.CRCTool.CRCCode.CRC32);

                byte[] buffer = File.ReadAllBytes(Application.LMS_DLL_NAME);
                ulong crc = crcTool.crctablefast(buffer);



                if (crc == Application.LMS_DLL_CRC)
                {
                    return true;
                }
                else
                {
                    MessageBox.Show(Application.LocalizationManager.GetString("LMS Error", Application.currentCulture), "Revit Tools", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return false;
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(Application.LocalizationManager.GetString("LMS Unknow Error", Application.currentCulture) + "\n" + ex.Message, "Revit Tools", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
            }
        }

        /// <summary>
        /// StdCall with CharSet.Auto marshals the string arguments as Unicode on Windows NT based
        /// systems. Each delegate signature must match its native export exactly.
        /// </summary>
        [UnmanagedFunctionPointer(System.Runtime.InteropServices.CallingConvention.StdCall, CharSet=CharSet.Auto)]
        public delegate bool LMS_CRC2(out ulong iCRC);

        [UnmanagedFunctionPointer(System.Runtime.InteropServices.CallingConvention.StdCall, CharSet=CharSet.Auto)]
        public delegate bool LMS_Check(String strAppName, String strGUID, Int32 iVersion, String strInfo, out ulong iMagicNumber, String strProductUrl);

        [UnmanagedFunctionPointer(System.Runtime.InteropServices.CallingConvention.StdCall, CharSet = CharSet.Auto)]
        public delegate bool LMS_DEMO_Check(String strAppName, String strGUID, out ulong iMagicNumber, out Int32 iTotal, out Int32 iRemain, out Int32 iStat, Int32 trialPeriod);

        [UnmanagedFunctionPointer(System.Runtime.InteropServices.CallingConvention.StdCall, CharSet = CharSet.Auto)]
        public delegate int LMS_GetLicStat();

        [UnmanagedFunctionPointer(System.Runtime.InteropServices.CallingConvention.StdCall, CharSet = CharSet.Auto)]
        public delegate int LMS_GetLicType();
    }
}
