/*
 * Profibus variant of the status read. One request fetches status mode, classic and condensed
 * mappings, complete status, and the display unit and value. The mapping chosen by the status mode
 * is converted to GDC and applied. Each event group's status is then cut from the complete status,
 * followed by calc depends and finish. The base mapping-and-group-status and batched detail phases
 * are skipped.
 */
using IKS.DTM.PrivateFunctions;
using System.Collections;

namespace NE107Communication
{
    public class CommStateMachineProfibus : CommStateMachine
    {
        private const int RP_STATUSMODE = 100;


        /// <summary>
        /// Indices into the Profibus argument layout; Initialize assigns them.
        /// </summary>
        private int PIDX_STATUSMODE = -1;
        private int PIDX_MAPPING_CLASSIC = -1;
        private int PIDX_MAPPING_CONDENSED = -1;
        private int PIDX_COMPLETE_STAT = -1;

        /// <summary>
        /// Recomputed from the device's status mode on every evaluation.
        /// </summary>
        private bool classicStatusMode = false;


        public override void Initialize(ICommControl a_commControl,
            IFunctionArgument[] a_args, IAppEnvironment a_env, bool a_readMeasurementValue)
        {
            classicStatusMode = false;

            // The layout is set before base.Initialize, because the base reads the suppress flag
            // and display value indices from it. Example: start 13 with amount 1 puts the
            // diagnosis function id at 17.
            PIDX_STATUSMODE = 0;
            PIDX_MAPPING_CLASSIC = 1;
            PIDX_MAPPING_CONDENSED = 2;
            PIDX_GRP_STAT = 3;
            PIDX_COMPLETE_STAT = 4;
            PIDX_SUP_FRM_MSG = 6;
            PIDX_FORCE_UPDATE = 7;
            PIDX_BLOCK_CYCLIC_UPDATE = 8;
            PIDX_COMM_ENABLED = 9;
            PIDX_UPDATE_CYCLE = 10;
            PIDX_DISP_VALUE_IDX = 11;
            PIDX_DISP_VALUE_AMT = 12;
            PIDX_DISP_VALUE_START = 13;

            PIDX_MAPPING = -1;
            PIDX_DET_GRP_STAT = -1;
            PIDX_DET_GRP_IDX = -1;

            base.Initialize(a_commControl, a_args, a_env, a_readMeasurementValue);
        }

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
                    // Unit and value are requested every cycle, whatever the measurement value
                    // setting.
                    SetDisplayValueIndices();

                    args = new IFunctionArgument[]
                    {
                        FunctionArguments[PIDX_STATUSMODE],
                        FunctionArguments[PIDX_MAPPING_CLASSIC],
                        FunctionArguments[PIDX_MAPPING_CONDENSED],
                        FunctionArguments[PIDX_COMPLETE_STAT],
                        FunctionArguments[m_pidx_unit],
                        FunctionArguments[m_pidx_value]
                    };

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
                    // Goes straight to the single combined read.
                    m_readPhase = RP_DETAILED_STATUS;

                    return;

                case RP_DETAILED_STATUS:
                    {
                        // Mode 0 selects the classic mapping; any other value selects the
                        // condensed one.
                        classicStatusMode = (FunctionArguments[PIDX_STATUSMODE].IntValue == 0);
                        string profibus_cat = (classicStatusMode) ? FunctionArguments[PIDX_MAPPING_CLASSIC].Value : FunctionArguments[PIDX_MAPPING_CONDENSED].Value;
                        string gdc_cat = ConversionProfibus.ConvertMapping2GDC(profibus_cat);

                        string complete_status = FunctionArguments[PIDX_COMPLETE_STAT].Value;

                        bool success = true;

                        // Every group of the accepted mapping gets its status; one rejected status
                        // fails the read without stopping the loop.
                        if (m_statusInfo.SetMapping(gdc_cat, true))
                        {
                            ArrayList groupList = m_statusInfo.GetEventGroups(false);
                            foreach (NE107Info.EventGroup group in groupList)
                            {
                                if (group != null)
                                {
                                    ulong groupIdx = group.ID;
                                    string status = ConversionProfibus.ExtractGDCGroupStatusFromCompleteStatus(complete_status, groupIdx);
                                    if (!m_statusInfo.SetGroupStatus(groupIdx, status))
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
                            // Success always continues with the framework update step.
                            m_readPhase = RP_CALC_DEPENDS;
                        }
                        else
                        {
                            m_readPhase = RP_FAILED;
                        }

                    }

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
