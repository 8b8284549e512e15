/*
 * Converts a HART category mapping, one hex digit per channel, into GDC form with two hex
 * characters per channel, and back again. The two channels in each byte are swapped.
 */
using System;

namespace NE107Communication
{
    public class ConversionHART
    {
        /// <summary>
        /// Maps a HART category digit to its GDC byte; unknown digits give "00".
        /// </summary>
        public static string MappingNibble2GDC(string nibble)
        {
            ulong nibbleInt = Convert.ToUInt32(nibble, 16);
            switch (nibbleInt)
            {
                case 3:
                    return "80";
                case 4:
                    return "20";
                case 5:
                    return "10";
                case 1:
                    return "04";
                case 0:
                    return "01";
            }
            return "00";
        }
        /// <summary>
        /// Both 0x00 and unknown categories give "0", which reads back as "01".
        /// </summary>
        public static string GDC2MappingNibble(string gdcCategory)
        {
            ulong cat = Convert.ToUInt32(gdcCategory, 16);
            switch (cat)
            {
                case 0x80:
                    return "3";
                case 0x20:
                    return "4";
                case 0x10:
                    return "5";
                case 0x04:
                    return "1";
                case 0x01:
                    return "0";
                case 0x00:
                    return "0";
            }
            return "0";
        }

        public static string ConvertMappingHART2GDC(string mappingStr)
        {
            // Each character pair is emitted low digit first. Example: "30" gives "01" then "80",
            // so "0180". The output is 64 characters.
            if (mappingStr.Length != 32) { return ""; } // Mapping must be 128 bit. String length is 128/4 char --> 32.
            string res = "";
            for (int i = 0; i < 32; i += 2)
            {
                string nibbleHigh = mappingStr[i].ToString();
                string nibbleLow = mappingStr[i + 1].ToString();
                res += MappingNibble2GDC(nibbleLow) + MappingNibble2GDC(nibbleHigh);
            }
            return res;
        }

        public static string ConvertMappingGDC2HART(string mappingStr)
        {
            // Each pair of GDC bytes becomes two digits, the second byte as the high digit.
            // Example: "0180" gives "30". The output is 32 characters.
            if (mappingStr.Length != 64) { return ""; } // Mapping must be 128 bit. String length is 128/4 char * 2* --> 64.
            string res = "";
            for (int i = 0; i < 32; i += 2)
            {
                string tetradLow = mappingStr[i * 2] + "" + mappingStr[i * 2 + 1];
                string tetradHigh = mappingStr[i * 2 + 2] + "" + mappingStr[i * 2 + 3];
                res += GDC2MappingNibble(tetradHigh) + GDC2MappingNibble(tetradLow);
            }
            return res;
        }
    }
}
