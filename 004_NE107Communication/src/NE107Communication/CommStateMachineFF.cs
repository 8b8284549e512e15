/*
 * Foundation Fieldbus variant of the status read. It fetches extended active bits, four category
 * maps, four category masks and the extended map in one twelve-argument request. The category maps
 * are turned into a GDC mapping, then status and mask are set for every event group. Unit and
 * value are read only when meaningful, followed by calc depends and finish. The read skips the
 * base mapping-and-group-status and batched detail phases.
 */
using System;
using IKS.DTM.PrivateFunctions;
using System.Collections;

namespace NE107Communication
{
    public class CommStateMachineFF : CommStateMachine
    {
        /// <summary>
        /// Indices into the FF argument layout; Initialize assigns them.
        /// </summary>
        private int PIDX_EXT_ACT_1 = -1;
        private int PIDX_EXT_ACT_2 = -1;
        private int PIDX_CAT_MAP_FAIL = -1;
        private int PIDX_CAT_MAP_OFF = -1;
        private int PIDX_CAT_MAP_MAINT = -1;
        private int PIDX_CAT_MAP_CHECK = -1;
        private int PIDX_CAT_MASK_FAIL = -1;
        private int PIDX_CAT_MASK_OFF = -1;
        private int PIDX_CAT_MASK_MAINT = -1;
        private int PIDX_CAT_MASK_CHECK = -1;
        private int PIDX_EXT_MAP_1 = -1;
        private int PIDX_EXT_MAP_2 = -1;


        public override void Initialize(ICommControl a_commControl,
            IFunctionArgument[] a_args, IAppEnvironment a_env, bool a_readMeasurementValue)
        {
            // Set before base.Initialize, because the base reads SUP_FRM_MSG and the display value
            // indices from this layout and derives the diagnosis indices from them. Example: start
            // 19 with amount 2 puts the diagnosis function id at 27.
            PIDX_EXT_ACT_1 = 0;
            PIDX_EXT_ACT_2 = 1;
            PIDX_CAT_MAP_FAIL = 2;
            PIDX_CAT_MAP_OFF = 3;
            PIDX_CAT_MAP_MAINT = 4;
            PIDX_CAT_MAP_CHECK = 5;
            PIDX_CAT_MASK_FAIL = 6;
            PIDX_CAT_MASK_OFF = 7;
            PIDX_CAT_MASK_MAINT = 8;
            PIDX_CAT_MASK_CHECK = 9;
            PIDX_EXT_MAP_1 = 10;
            PIDX_EXT_MAP_2 = 11;
            PIDX_SUP_FRM_MSG = 12;
            PIDX_FORCE_UPDATE = 13;
            PIDX_BLOCK_CYCLIC_UPDATE = 14;
            PIDX_COMM_ENABLED = 15;
            PIDX_UPDATE_CYCLE = 16;
            PIDX_DISP_VALUE_IDX = 17;
            PIDX_DISP_VALUE_AMT = 18;
            PIDX_DISP_VALUE_START = 19;

            // The FF sequence never enters the phases that use these indices.
            PIDX_MAPPING = -1;
            PIDX_DET_GRP_STAT = -1;
            PIDX_DET_GRP_IDX = -1;

            base.Initialize(a_commControl, a_args, a_env, a_readMeasurementValue);
        }

        /// <summary>
        /// RP_START behaves as in the base. RP_DETAILED_STATUS issues the single twelve-argument
        /// request, and RP_UNIT_AND_VALUE reads unit then value of the selected display slot.
        /// </summary>
        public override void StartNextPhase()
        {
            IFunctionArgument[] args = null;
            switch (m_readPhase)
            {
                case RP_START:
                    if (FunctionArguments[PIDX_SUP_FRM_MSG].IntValue == 0)
                    {
                        FunctionArguments[PIDX_SUP_FRM_MSG].IntValue = 1;
                        commControl.ForceUpdateData(false);
                    }
                    else
                    {
                        ReadFinished();
                    }
                    return;

                case RP_DETAILED_STATUS:

                    // read extended active and all categorization
                    args = new IFunctionArgument[12];
                    args[0] = FunctionArguments[PIDX_EXT_ACT_1];
                    args[1] = FunctionArguments[PIDX_EXT_ACT_2];
                    args[2] = FunctionArguments[PIDX_CAT_MAP_FAIL];
                    args[3] = FunctionArguments[PIDX_CAT_MAP_OFF];
                    args[4] = FunctionArguments[PIDX_CAT_MAP_MAINT];
                    args[5] = FunctionArguments[PIDX_CAT_MAP_CHECK];
                    args[6] = FunctionArguments[PIDX_CAT_MASK_FAIL];
                    args[7] = FunctionArguments[PIDX_CAT_MASK_OFF];
                    args[8] = FunctionArguments[PIDX_CAT_MASK_MAINT];
                    args[9] = FunctionArguments[PIDX_CAT_MASK_CHECK];
                    args[10] = FunctionArguments[PIDX_EXT_MAP_1];
                    args[11] = FunctionArguments[PIDX_EXT_MAP_2];

                    commControl.ReadRequest(args);

                    return;

                case RP_UNIT_AND_VALUE:
                    // The display index is re-read from the arguments because it may have changed
                    // since the last cycle.
                    SetDisplayValueIndices();

                    args = new IFunctionArgument[2];
                    args[0] = FunctionArguments[m_pidx_unit];
                    args[1] = FunctionArguments[m_pidx_value];

                    commControl.ReadRequest(args);

                    return;

                case RP_CALC_DEPENDS:
                    commControl.ForceUpdateData(false);

                    return;
                default: // RP_NONE
                    break;
            }
        }

        protected override void EvaluateReadPhase()
        {
            switch (m_readPhase)
            {
                case RP_START:
                    // Goes straight to the single detailed read, skipping the base mapping phase.
                    m_readPhase = RP_DETAILED_STATUS;

                    return;

                case RP_DETAILED_STATUS:
                    {
                        // Each combined string gets an eight-character zero prefix. Group
                        // extraction needs exactly 256 characters, so the two device parts
                        // together must be 248 characters, or every group status comes out empty.
                        string ext_act = "00000000";
                        {
                            ext_act += FunctionArguments[PIDX_EXT_ACT_1].Value;
                            ext_act += FunctionArguments[PIDX_EXT_ACT_2].Value;
                            string ext_map = "00000000";
                            ext_map += FunctionArguments[PIDX_EXT_MAP_1].Value;
                            ext_map += FunctionArguments[PIDX_EXT_MAP_2].Value;

                            // Category maps and masks arrive as decimal strings and are truncated
                            // to 32 bits; non-numeric text makes Convert throw.
                            uint cat_map_fail = (uint)Convert.ToUInt64(FunctionArguments[PIDX_CAT_MAP_FAIL].Value, 10);
                            uint cat_map_off = (uint)Convert.ToUInt64(FunctionArguments[PIDX_CAT_MAP_OFF].Value, 10);
                            uint cat_map_maint = (uint)Convert.ToUInt64(FunctionArguments[PIDX_CAT_MAP_MAINT].Value, 10);
                            uint cat_map_chck = (uint)Convert.ToUInt64(FunctionArguments[PIDX_CAT_MAP_CHECK].Value, 10);
                            uint cat_mask_fail = (uint)Convert.ToUInt64(FunctionArguments[PIDX_CAT_MASK_FAIL].Value, 10);
                            uint cat_mask_off = (uint)Convert.ToUInt64(FunctionArguments[PIDX_CAT_MASK_OFF].Value, 10);
                            uint cat_mask_maint = (uint)Convert.ToUInt64(FunctionArguments[PIDX_CAT_MASK_MAINT].Value, 10);
                            uint cat_mask_chck = (uint)Convert.ToUInt64(FunctionArguments[PIDX_CAT_MASK_CHECK].Value, 10);

                            bool success = true;

                            // The argument order is failure, check, off-spec, maintenance,
                            // matching the converter's parameters, so check comes before off.
                            string gdc_cat = ConversionFF.ConvertFFMapping2GDC(cat_map_fail, cat_map_chck, cat_map_off, cat_map_maint);

                            if (m_statusInfo.SetMapping(gdc_cat, true))
                            {
                                ArrayList groupList = m_statusInfo.GetEventGroups(false);

                                // A rejected status or mask marks the read failed, but the
                                // remaining groups are still processed.
                                foreach (NE107Info.EventGroup group in groupList)
                                {
                                    if (group != null)
                                    {
                                        // The group ID selects four bytes, eight hex characters,
                                        // at offset ID times 8 in both combined strings.
                                        uint groupIdx = (uint)group.ID;
                                        string status = ConversionFF.ExtractGDCGroupStatusFromCompleteStatus(ext_act, groupIdx);
                                        string mask = ConversionFF.ExtractGDCGroupStatusFromCompleteStatus(ext_map, groupIdx);
                                        if (!m_statusInfo.SetGroupStatus(groupIdx, status))
                                        {
                                            success = false;
                                        }
                                        if (!m_statusInfo.SetGroupMask(groupIdx, mask))
                                        {
                                            success = false;
                                        }
                                    }
                                }
                            }
                            else
                            {
                                success = false;
                            }

                            if (success)
                            {
                                // When the measurement value is not meaningful, the read finishes
                                // directly without the calc depends step.
                                m_readPhase = (MeasurementValueMeaningful()) ? RP_UNIT_AND_VALUE : RP_FINISH;
                            }
                            else
                            {
                                m_readPhase = RP_FAILED;
                            }

                        }

                    }

                    return;

                case RP_UNIT_AND_VALUE:

                    // After unit and value, the framework update runs before finishing.
                    m_readPhase = RP_CALC_DEPENDS;
                    return;

                case RP_CALC_DEPENDS:

                    m_readPhase = RP_FINISH;

                    return;

                default: // RP_NONE
                    break;
            }
        }
    }
}
