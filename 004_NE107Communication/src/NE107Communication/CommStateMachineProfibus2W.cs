/*
 * Reads a profibus2w device's NE107 mapping and complete status register together and stores them
 * in m_statusInfo after converting them to GDC form. StartNextPhase issues the action for the
 * current m_readPhase, and EvaluateReadPhase picks the next phase: 0 goes to 3, 3 goes to 6 or 8,
 * and 6 goes to 7. Phase 3 sends a single read request for the mapping, the complete status, the
 * unit and the value. ConversionProfibus2W does the byte conversions. In its encoding, each
 * diagnostic link byte has exactly one bit set for one category.
 */
namespace NE107Communication
{
	using System;
	using System.Collections;
	using IKS.DTM.PrivateFunctions;

	/// <summary>
	/// Zusätzliche machine für profibus2w, .
	/// Bisher gab es nur einen Mechanismus, um das gesamte Status Register und das gesamte Masking Register zu lesen.
	/// Hier ein  zusätzliche Mechanismus, um das gesamte Status Registe und ein einzelnes Masking Register zu lesen.
	/// Da die  Schnittstelle der generischen Dtm dies in der Form nicht vorgesehen hat, muss dies hier gelößt werden.
	/// </summary>
	public class CommStateMachineProfibus2W : CommStateMachine
    {
        private const int RP_STATUSMODE = 100;

        /// <summary>
        /// Index of the complete status argument in FunctionArguments. It stays -1 until Initialize
        /// sets it to 2, so phases 3 and later depend on Initialize having run first.
        /// </summary>
        private int PIDX_COMPLETE_STAT = -1;

        public override void Initialize(ICommControl a_commControl, IFunctionArgument[] a_args, IAppEnvironment a_env, bool a_readMeasurementValue)
        {
            // The argument layout is assigned before base.Initialize is called, so the indices are
            // already in place while the base processes a_args.
            this.PIDX_MAPPING = 0;
            this.PIDX_GRP_STAT = 1;
            this.PIDX_COMPLETE_STAT = 2;
            this.PIDX_SUP_FRM_MSG = 3;
            this.PIDX_FORCE_UPDATE = 4;
            this.PIDX_BLOCK_CYCLIC_UPDATE = 5;
            this.PIDX_COMM_ENABLED = 6;
            this.PIDX_UPDATE_CYCLE = 7;
            this.PIDX_DISP_VALUE_IDX = 8;
            this.PIDX_DISP_VALUE_AMT = 9;
            // Display values occupy argument indices from 10 upward, after the ten fixed arguments
            // at 0 to 9.
            this.PIDX_DISP_VALUE_START = 10;

            this.PIDX_DET_GRP_STAT = -1;//Nicht implementiert in profibus2w
            this.PIDX_DET_GRP_IDX = -1;

            base.Initialize(a_commControl, a_args, a_env, a_readMeasurementValue);
        }

        public override void StartNextPhase()
        {
            IFunctionArgument[] args = null;
            switch (m_readPhase)
            {
                case 0://Mapping is important
                    // On the first pass the argument is 0, so it is set to 1 and a forced update
                    // is requested. On a later pass in phase 0 it is already non-zero, and the
                    // read is ended instead.
                    if (FunctionArguments[PIDX_SUP_FRM_MSG].IntValue == 0)
                    {
                        FunctionArguments[PIDX_SUP_FRM_MSG].IntValue = 1;
                        commControl.ForceUpdateData(false);
                        break;
                    }
                    else
                    {
                        ReadFinished();
                    }
                    break;

                case 3:
                    // This runs before the array below is built, because that array indexes
                    // FunctionArguments with m_pidx_unit and m_pidx_value.
                    this.SetDisplayValueIndices();
                    // The order is mapping, complete status, unit, value, so one request returns
                    // both registers. Phase 3 of EvaluateReadPhase then reads the first two back
                    // by their indices.
                    args = new IFunctionArgument[4] { 
                        FunctionArguments[PIDX_MAPPING],
                        FunctionArguments[PIDX_COMPLETE_STAT],
                        FunctionArguments[m_pidx_unit],
                        FunctionArguments[m_pidx_value] };
                    commControl.ReadRequest(args);
                    break;

                case 6:
                    commControl.ForceUpdateData(false);
                    break;
            }
        }

        /// <summary>
        /// Data modell in profibus2w is slightly different, so this method is polymorphically overriden here.
        /// </summary>
        protected override void EvaluateReadPhase()
        {
            // Only phases 0, 3 and 6 change m_readPhase here. Any other phase is left unchanged.
            switch (m_readPhase)
            {
                // read mapping
                case 0:
                    m_readPhase = 3;
                    break;

                case 3:
                    //values
                    {
                        //Extract mapping. Strore birectionally
                        string mapping = FunctionArguments[PIDX_MAPPING].Value;
                        // The result is "" unless the raw mapping is exactly 64 hex characters.
                        string mappingGDC = ConversionProfibus2W.ConvertMapping2GDC(mapping);

                        // This starts true and is cleared if SetMapping rejects the mapping or if
                        // any group status is rejected. A single failure is enough to send the
                        // machine to phase 8.
                        bool groupUpdated = true;

                        if (m_statusInfo.SetMapping(mappingGDC, true))
                        {
                            string completeStatus = FunctionArguments[PIDX_COMPLETE_STAT].Value;

                            ArrayList eventGroups = m_statusInfo.GetEventGroups(false);
                            foreach (NE107Info.EventGroup group in eventGroups)
                            {
                                if (group != null)
                                {
                                    ulong groupIndex = group.ID;
                                    // For group ID 2 this takes characters 16 to 23 of the
                                    // 256-character status and reverses their byte order.
                                    string cStat = ConversionProfibus2W.ExtractGDCGroupStatusFromCompleteStatus(completeStatus, groupIndex);

                                    if (!m_statusInfo.SetGroupStatus(groupIndex, cStat))
                                    {
                                        groupUpdated = false;
                                    }
                                }
                            }
                        }
                        else
                        {
                            groupUpdated = false;
                        }

                        // Phase 6 triggers another forced update in StartNextPhase. Phase 8 has no
                        // case in either method here.
                        if (groupUpdated)
                        {
                            m_readPhase = 6;
                        }
                        else
                        {
                            m_readPhase = 8;
                        }
                    }
                    break;

                case 6:
                    m_readPhase = 7;
                    break;
            }
        }
    }

    /// <summary>
    /// Converts between profibus2w one-hot diagnostic link bytes and GDC category bytes. Every byte
    /// is handled as a two-character hex string.
    /// </summary>
    public class ConversionProfibus2W
    {
        public static string DiagStatusLink2GDC(string diagStatusLinkHex)
        {
            // Convert.ToUInt32 with base 16 throws FormatException if the string is not valid hex.
            // Only the five single-bit values below are recognised, and every other value,
            // including combinations, maps to "00". For example, "08" gives "80".
            uint diagStatusLinkHexParsed = Convert.ToUInt32(diagStatusLinkHex, 16);
            ulong diagStatusLink = diagStatusLinkHexParsed;

            switch (diagStatusLink)
            {
                case 0x01: // Cond. Signal 0
                    return "04"; // Function Check

                case 0x08: // Cond. Signal 2
                    return "80"; // Maintenance Required

                case 0x10: // Cond. Signal 5
                    return "20";

                case 0x20: // Cond. Signal 4
                    return "10";

                case 0x40: // Cond. Signal 1
                    return "01"; // Measured Value

                default:// Should not happen...
                    return "00"; // None
            }
        }

        /// <summary>
        /// This is the inverse of DiagStatusLink2GDC for the five recognised codes. For example,
        /// "20" gives "10", and DiagStatusLink2GDC("10") gives back "20". Unknown codes give "00".
        /// </summary>
        public static string GDC2DiagStatusLink(string gdcCategory)
        {
            uint gdcCategoryHexParsed = Convert.ToUInt32(gdcCategory, 16);
            ulong gdcCategory_ = gdcCategoryHexParsed;

            switch (gdcCategory_)
            {
                case 0x04: // Function Check
                    return "01";

                case 0x01: // Measured Value
                    return "40";

                case 0x10:
                    return "20";

                case 0x20:
                    return "10";

                // Maintenance Required
                case 0x80:
                    return "08";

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
            // A mapping must be exactly 32 bytes, which is 64 hex characters; any other length
            // returns "". Each byte is converted in place, so byte order is kept.
            if (diagEventSwitch.Length != 2 * 32)
            {
                return "";
            }
            string diagEventSwitchGDC = "";

            for (int i = 0; i < 32; i++)
            {
                diagEventSwitchGDC += DiagStatusLink2GDC(diagEventSwitch.Substring(i * 2, 2));
            }

            return diagEventSwitchGDC;
        }

        /// <summary>
        /// Returns the event mapping in profibus from GDC Mapping structure of the attribute object NE107_Event_Groups
        /// </summary>
        public static string ConvertGDCMapping2Profibus(string gdcMapping)
        {
            // This has the same 64-character rule as ConvertMapping2GDC, applied in the reverse
            // direction, and byte order is kept.
            if (gdcMapping.Length != 2 * 32)
            {
                return "";
            }
            string diagEventSwitch = "";

            for (int i = 0; i < 32; i++)
            {
                diagEventSwitch += GDC2DiagStatusLink(gdcMapping.Substring(i * 2, 2));
            }

            return diagEventSwitch;
        }

        public static string ExtractGDCGroupStatusFromCompleteStatus(string completeStatus, ulong groupIndex)
        {
            // The complete status is 32 groups times 4 bytes, which is 256 hex characters. Group n
            // occupies characters n*8 to n*8+7.
            if (completeStatus.Length != 2 * 32 * 4)
            {
                return "";
            }

            string gdcByteString = "";

            for (int i = 0; i < 4; i++)
            {
                gdcByteString += completeStatus[((int)groupIndex * 4 + i) * 2] + "" + completeStatus[((int)groupIndex * 4 + i) * 2 + 1];
            }

            string gdcByteStringReordered = "";
            // The 4 bytes are reversed. For example, "11223344" becomes "44332211".
            for (int i = 3; i >= 0; i--)
            {
                gdcByteStringReordered += gdcByteString.Substring(i * 2, 2);
            }
            return gdcByteStringReordered;
        }

        /// <summary>
        /// This is the inverse of ExtractGDCGroupStatusFromCompleteStatus. The 8-character
        /// groupStatus is written reversed into group n's slot, and all other characters are
        /// unchanged. A length other than 256 returns "".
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
                completeStatusChars[((int)groupIndex * 4 + i) * 2] = groupStatus[(3 - i) * 2];
                completeStatusChars[((int)groupIndex * 4 + i) * 2 + 1] = groupStatus[(3 - i) * 2 + 1];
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
