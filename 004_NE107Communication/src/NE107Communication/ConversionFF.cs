/*
 * Static helpers that translate Foundation Fieldbus status data to and from GDC form. A GDC
 * mapping is 32 channels written as 64 hex characters, one byte each, with category bits 0x80
 * failure, 0x10 check, 0x20 off-spec and 0x04 maintenance. FF keeps one 32-bit map per category.
 * Group status bytes are bit-reversed, and 32-bit masks are byte-swapped.
 */
using System;

namespace NE107Communication
{
    public class ConversionFF
    {
        /// <summary>
        /// Conversion from native GDC to FF status mapping
        /// </summary>
        /// <param name="mapping"></param>
        /// <param name="failure_map"></param>
        /// <param name="check_map"></param>
        /// <param name="offspec_map"></param>
        /// <param name="maintenance_map"></param>
        public static void ConvertGDCMapping2FF(string mapping,
            out uint failure_map, out uint check_map, out uint offspec_map, out uint maintenance_map)
        {
            failure_map = 0;
            check_map = 0;
            offspec_map = 0;
            maintenance_map = 0;
            // Channel i reads hex characters 2i and 2i+1 and sets bit i in each matching map.
            // Example: "80" for channel 0 sets bit 0 of failure_map. The mapping needs at least 64
            // characters.
            for (uint i = 0; i < 32; i++)
            {
                string elemStr = mapping[((int)i) * 2] + "" + mapping[((int)i) * 2 + 1];
                uint elem = Convert.ToUInt32(elemStr, 16);
                if ((elem & 0x80) != 0) { failure_map |= (uint)(0x1 << (int)i); }
                if ((elem & 0x10) != 0) { check_map |= (uint)(0x1 << (int)i); }
                if ((elem & 0x20) != 0) { offspec_map |= (uint)(0x1 << (int)i); }
                if ((elem & 0x04) != 0) { maintenance_map |= (uint)(0x1 << (int)i); }
            }
        }
        /// <summary>
        /// Conversion from FF to native GDC status mapping
        /// </summary>
        /// <param name="failure_map"></param>
        /// <param name="check_map"></param>
        /// <param name="offspec_map"></param>
        /// <param name="maintenance_map"></param>
        /// <returns></returns>
        public static string ConvertFFMapping2GDC(uint failure_map, uint check_map, uint offspec_map, uint maintenance_map)
        {
            string mapping = "";
            // Inverse of the above, always 64 lowercase hex characters. Example: bit 3 set in the
            // check and maintenance maps gives byte 3 as 0x14, written "14".
            for (int i = 0; i < 32; i++)
            {
                byte elem = 0;
                if ((failure_map & (0x1 << i)) != 0) { elem |= 0x80; }
                if ((check_map & (0x1 << i)) != 0) { elem |= 0x10; }
                if ((offspec_map & (0x1 << i)) != 0) { elem |= 0x20; }
                if ((maintenance_map & (0x1 << i)) != 0) { elem |= 0x04; }
                string elemStr = Convert.ToString(elem, 16);
                while (elemStr.Length < 2) { elemStr = "0" + elemStr; }
                mapping += elemStr;
            }
            return mapping;
        }

        public static byte ReverseBitsWith3Operations(byte b)
        {
            // Reverses the bit order of a byte with a multiply, mask and modulo-1023 step.
            // Examples: 0x01 becomes 0x80 and 0x06 becomes 0x60.
            return (byte)(((b * 0x0202020202uL & 0x010884422010uL) % 1023) & 0xFF);
        }

        public static uint ReverseBytes(uint val)
        {
            // Example: 0x11223344 becomes 0x44332211.
            return ((val & 0x000000FF) << 24) |
                   ((val & 0x0000FF00) << 8) |
                   ((val & 0x00FF0000) >> 8) |
                   ((val & 0xFF000000) >> 24);
        }

        public static string ExtractGDCGroupStatusFromCompleteStatus(string completeStatus, uint groupIndex)
        {
            // The complete status must be 128 bytes as hex, 32 groups of four bytes; any other
            // length gives an empty string. Group g uses characters 8g to 8g+7, and each byte is
            // bit-reversed. Example: group 1 with "01000000" gives "80000000".
            if (completeStatus.Length != 256) { return ""; }
            string ret = "";
            for (int i = 0; i < 4; i++)
            {
                string elemStr = completeStatus[(((int)groupIndex) * 4 + i) * 2] + "" + completeStatus[(((int)groupIndex) * 4 + i) * 2 + 1];
                byte elem = Convert.ToByte(elemStr, 16);
                elem = ReverseBitsWith3Operations(elem);
                string transformedStr = Convert.ToString(elem, 16);
                while (transformedStr.Length < 2) { transformedStr = "0" + transformedStr; }
                ret += transformedStr;
            }
            return ret;
        }

        public static string ConvertFFMask2GDC(uint ffMask)
        {
            // Swaps byte order and pads to eight hex digits. Example: 0x000000FF gives "ff000000".
            uint gdcMask = ReverseBytes(ffMask);
            string gdcStr = Convert.ToString(gdcMask, 16);
            while (gdcStr.Length < 8) { gdcStr = "0" + gdcStr; }
            return gdcStr;
        }

        public static uint ConvertGDCMask2FF(uint gdcMask)
        {
            return ReverseBytes(gdcMask);
        }
    }
}
