/*
 * Converts NE107 data between the profibus diagnostic link encoding and GDC category bytes, all as
 * hex strings. Mapping conversion also permutes the 32 event bytes, and the same permutation
 * undoes itself in the reverse method. Group status helpers extract, reorder or overwrite 4-byte
 * slots in a 256-character complete status.
 */
namespace NE107Communication
{
	using System;

    public class ConversionProfibus
    {
        public static string DiagStatusLink2GDC(string diagStatusLinkHex)
        {
            uint diagStatusLinkHexParsed = Convert.ToUInt32(diagStatusLinkHex, 16);
            ulong diagStatusLink = diagStatusLinkHexParsed;

            // Only the low nibble is used. For example, "F4" gives state 4 and returns "80".
            // States 9 to 15 return "00".
            ulong state = diagStatusLink & 0x0f;

            switch (state)
            {
                case 4: // Cond. Signal 1, 3
                case 6: // Cond. Signal 1, 2
                case 7: // Cond. Signal 1, 2, 3
                    return "80"; // Maintenance Required

                case 3: // Cond. Signal 0, 2
                case 5: // Cond. Signal 0, 3
                    return "20";

                case 8: // Cond. Signal 2, 3
                    return "10";

                case 1: // Cond. Signal 0
                case 2: // Cond. Signal 1
                    return "04"; // Function Check

                case 0: // Cond. Signal none
                    return "01"; // Measured Value

                default:// Should not happen...
                    return "00"; // None
            }
        }

        public static string GDC2DiagStatusLink(string gdcCategory)
        {
            uint gdcCategoryHexParsed = Convert.ToUInt32(gdcCategory, 16);
            ulong gdcCategory_ = gdcCategoryHexParsed;

            // The codes returned here read back through DiagStatusLink2GDC. For example, "10"
            // gives "58", whose low nibble 8 maps back to "10", and "04" gives "12", whose nibble
            // 2 maps back to "04". Unknown categories give "00", which reads back as "01".
            switch (gdcCategory_)
            {
                case 0x04: // Function Check
                    return "12";

                case 0x01: // Measured Value
                    return "00";

                case 0x10:
                    return "58";

                case 0x20:
                    return "25";

                // Maintenance Required
                case 0x80:
                    return "34";

                // None
                default:
                    break;
            }
            return "00";
        }

        /// <summary>
        /// Returns the GDC event mapping from the profibus DiagLinkEventSwitch structure of the attribute object NE107_Event_Groups
        /// </summary>
        public static string ConvertMapping2GDC(string diagEventSwitch)
        {
            // Input may be 128 or 192 characters, but only the first 64 characters (32 bytes) are
            // read. Output is always 64 characters.
            if (diagEventSwitch.Length != 3 * 2 * 32 && diagEventSwitch.Length != 2 * 2 * 32)
            {
                return "";
            }
            string diagEventSwitchGDC = "";
            for (int i = 0; i < 32; i++)
            {
                string gdcByte = "" + diagEventSwitch[(31 - i) * 2] + diagEventSwitch[(31 - i) * 2 + 1];
                string gdcDiagStatusLink = DiagStatusLink2GDC(gdcByte);
                diagEventSwitchGDC += gdcDiagStatusLink;
            }
            // Together with the reversed loop above, output byte 8i+j comes from input byte
            // 24-8i+j. The four 8-byte blocks swap order end to end, while each block keeps its
            // inner order. For example, output byte 0 comes from input byte 24.
            char[] diagEventSwitchReordered = new char[4 * 2 * 8];
            for (int i = 0; i < 4; i++)
            {
                for (int j = 0; j < 8; j++)
                {
                    diagEventSwitchReordered[(8 * i + j) * 2] = diagEventSwitchGDC[(8 * i + (7 - j)) * 2];
                    diagEventSwitchReordered[(8 * i + j) * 2 + 1] = diagEventSwitchGDC[(8 * i + (7 - j)) * 2 + 1];
                }
            }

            string diagEventSwitchFinal = "";
            foreach (char c in diagEventSwitchReordered)
            {
                diagEventSwitchFinal += c;
            }

            return diagEventSwitchFinal;
        }

        /// <summary>
        /// Returns the event mapping in profibus from GDC Mapping structure of the attribute object NE107_Event_Groups
        /// </summary>
        public static string ConvertGDCMapping2Profibus(string gdcMapping, string diagEventSwitchDefault)
        {
            // There is no length check, so gdcMapping needs at least 64 characters. This is the
            // same block permutation as ConvertMapping2GDC, which is its own inverse.
            char[] gdcMappingReordered = new char[4 * 2 * 8];
            for (int i = 0; i < 4; i++)
            {
                for (int j = 0; j < 8; j++)
                {
                    gdcMappingReordered[(8 * i + j) * 2] = gdcMapping[(8 * i + (7 - j)) * 2];
                    gdcMappingReordered[(8 * i + j) * 2 + 1] = gdcMapping[(8 * i + (7 - j)) * 2 + 1];
                }
            }

            string diagEventSwitchReordered = "";
            foreach (char c in gdcMappingReordered)
            {
                diagEventSwitchReordered += c;
            }

            string diagEventSwitch = "";

            for (int i = 0; i < 32; i++)
            {
                string gdcByte = "" + diagEventSwitchReordered[(31 - i) * 2] + diagEventSwitchReordered[(31 - i) * 2 + 1];
                string gdcDiagStatusLink = GDC2DiagStatusLink(gdcByte);
                diagEventSwitch += gdcDiagStatusLink;
            }

            // Any part of the default beyond the 64 converted characters is copied unchanged. A
            // 192-character default therefore yields a 192-character result.
            if (diagEventSwitchDefault.Length > diagEventSwitch.Length)
            {
                diagEventSwitch += diagEventSwitchDefault.Substring(diagEventSwitch.Length, diagEventSwitchDefault.Length - diagEventSwitch.Length);
            }

            return diagEventSwitch;
        }

        public static string ConvertGroupStatus2GDC(string groupStatus)
        {
            // Exactly 12 characters are required, but only the first 4 bytes are used, in reverse
            // order. For example, "AABBCCDDEEFF" gives "DDCCBBAA".
            if (groupStatus.Length != 3 * 2 * 2)
            {
                return "";
            }

            string gdcPrefix = "";
            for (int counter = 0; counter < 4; ++counter)
            {
                string gdcByte = "" + groupStatus[counter * 2] + groupStatus[counter * 2 + 1];
                gdcPrefix = gdcByte + gdcPrefix;
            }

            return gdcPrefix;
        }

        /// <summary>
        /// Unlike the profibus2w variant, the 4 bytes of group n (characters n*8 to n*8+7) are
        /// returned in their stored order.
        /// </summary>
        public static string ExtractGDCGroupStatusFromCompleteStatus(string completeStatus, ulong groupIndex)
        {
            if (completeStatus.Length != 2 * 32 * 4)
            {
                return "";
            }

            string gdcByteString = "";

            for (int i = 0; i < 4; i++)
            {
                gdcByteString += completeStatus[((int)groupIndex * 4 + i) * 2] + "" + completeStatus[((int)groupIndex * 4 + i) * 2 + 1];
            }
            return gdcByteString;
        }

        /// <summary>
        /// groupStatus must have at least 8 characters, and it is written into group n's slot in
        /// its given order.
        /// </summary>
        public static string ModifyGDCGroupStatusInCompleteStatus(string completeStatus, ulong groupIndex, string groupStatus)
        {
            if (completeStatus.Length != 2 * 32 * 4)
            {
                return "";
            }

            char[] completeStatusChars = completeStatus.ToCharArray();

            for (int i = 0; i < 4; i++)
            {
                completeStatusChars[((int)groupIndex * 4 + i) * 2] = groupStatus[i * 2];
                completeStatusChars[((int)groupIndex * 4 + i) * 2 + 1] = groupStatus[i * 2 + 1];
            }

            string newCompleteStatusString = "";

            foreach (char c in completeStatusChars)
            {
                newCompleteStatusString += c;
            }

            return newCompleteStatusString;
        }
    }
}
