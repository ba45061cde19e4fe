/*
 * Translates a combo-box text into a loop-value keyword, folding three temperature names into
 * "TEMP" and passing "DISABLED", "UR" and "DEW POINT" through unchanged.
 */
using System;


namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib
{

    public partial class fURTBB : CALRAVEL.Nodes.Devices.DeviceWindow2
    {

        private string Get_VAR_LOOP_VALUE(string comboValue)
        {

            switch (comboValue)
            {
                // Matching is exact and case-sensitive, so "pt100_out" falls through to default.
                case "T_OUT":
                case "PT100_OUT":
                case "TEMP":
                    return "TEMP";

                case "DISABLED":
                    return "DISABLED";



                case "UR":
                    return "UR";

                case "DEW POINT":
                    return "DEW POINT";

                // Any unlisted text, or a null argument, returns null.
                default:

                    return null;


            }



        }
    }



}
