/*
 * Runs a multi-step read of a device's diagnostic status and publishes the result.
 * ResetStateMachine sets the phase to start. StartNextPhase then issues the request for the
 * current phase through the comm control. When that request completes, ReadFinished calls
 * EvaluateReadPhase, which uses the values just read and moves the phase on; it then either starts
 * the next phase, finishes or fails. All device values live in the FunctionArguments array owned
 * by the comm control, found through PIDX_ index fields that subclasses may reassign before
 * calling base Initialize. Each SetState call pushes a deep copy of the status set, plus an
 * optional formatted measurement value, to the comm control.
 */
using System;
using System.Collections.Generic;
using IKS.DTM.PrivateFunctions;
using System.Collections;

using JALDETO.Conversion;
using IXRIRIO.CommonTools2;

namespace NE107Communication
{
    public class CommStateMachine : ICommStateMachine
    {
        #region Declarations

        /// <summary>
        /// Phase codes held in m_readPhase. With RP_NONE, StartNextPhase and EvaluateReadPhase do
        /// nothing, so no read is in progress.
        /// </summary>
        protected const int RP_NONE = -1;
        protected const int RP_START = 0;
        protected const int RP_MAPPING = 1;
        protected const int RP_GROUP_STATUS = 2;
        protected const int RP_DETAILED_STATUS = 3;
        protected const int RP_VALUE = 4;
        protected const int RP_UNIT = 5;
        protected const int RP_CALC_DEPENDS = 6;
        protected const int RP_FINISH = 7;
        protected const int RP_FAILED = 8;
        protected const int RP_UNIT_AND_VALUE = 10;
        protected const int RP_MAPPING_AND_GROUP_STATUS = 11;

        /// <summary>
        /// Indices into FunctionArguments for the base layout. They are fields rather than
        /// constants so subclass Initialize overrides can remap them; PIDX_MAPPING keeps the
        /// default 0.
        /// </summary>
        protected int PIDX_MAPPING;

        protected int PIDX_GRP_STAT = 1;
        protected int PIDX_DET_GRP_STAT = 2;
        /// <summary>
        /// The base layout reserves eight group status slots (2 to 9) and eight group index slots
        /// (10 to 17), which matches detailed_param_count.
        /// </summary>
        protected int PIDX_DET_GRP_IDX = 10;
        protected int PIDX_SUP_FRM_MSG = 18;
        protected int PIDX_FORCE_UPDATE = 19;
        protected int PIDX_BLOCK_CYCLIC_UPDATE = 20;
        protected int PIDX_COMM_ENABLED = 21;
        protected int PIDX_UPDATE_CYCLE = 22;
        protected int PIDX_DISP_VALUE_IDX = 23;
        protected int PIDX_DISP_VALUE_AMT = 24;
        /// <summary>
        /// Each display value takes four consecutive arguments from here: value, unit, conversion
        /// code and edit format.
        /// </summary>
        protected int PIDX_DISP_VALUE_START = 25;

        /// <summary>
        /// These follow the display value block, so Initialize computes them once the configured
        /// amount is known.
        /// </summary>
        protected int PIDX_DIAGNOSIS_FUNCTIONID = -1;
        protected int PIDX_DIAGNOSIS_NODEID = -1;
        protected int PIDX_TRIGGER = -1;

        /// <summary>
        /// Only usable after Initialize has computed the three indices.
        /// </summary>
        public int DiagnosisFunctionId { get { return FunctionArguments[PIDX_DIAGNOSIS_FUNCTIONID].IntValue; } }
        public int DiagnosisNodeId { get { return FunctionArguments[PIDX_DIAGNOSIS_NODEID].IntValue; } }
        public int TriggerValue { get { return FunctionArguments[PIDX_TRIGGER].IntValue; } }

        public int MeasurementValue
        {
            get
            {
                return FunctionArguments[PIDX_DISP_VALUE_IDX].IntValue;
            }
            set
            {
                FunctionArguments[PIDX_DISP_VALUE_IDX].IntValue = value;
            }
        }

        /// <summary>
        /// Collects the value argument of each display value, which is every fourth entry. Example:
        /// amount 2 and start 25 give indices 25 and 29.
        /// </summary>
        public List<IFunctionArgument> MeasurementValues
        {
            get
            {
                List<IFunctionArgument> values = new List<IFunctionArgument>();
                int measurement_value_amount = FunctionArguments[PIDX_DISP_VALUE_AMT].IntValue;
                for (int i = 0; i < measurement_value_amount; i++)
                {
                    values.Add(FunctionArguments[PIDX_DISP_VALUE_START + i * 4]);
                }
                return values;
            }
        }

        /// <summary>
        /// Reads and writes go straight to the comm control's own array, so both sides see the same
        /// values.
        /// </summary>
        protected IFunctionArgument[] FunctionArguments { get { return commControl.FunctionArguments; } }

        /// <summary>
        /// m_readIndex is the position in m_raisedGroupIndices where the next detailed batch
        /// starts. m_entriesToRead is the size of the batch in flight, which EvaluateReadPhase
        /// reuses to read the answers.
        /// </summary>
        protected int m_readPhase;
        protected int m_readIndex;
        protected int m_entriesToRead;

        protected bool m_readMeasurementValue;
        /// <summary>
        /// Holds the SUP_FRM_MSG setting seen at Initialize; FinishDeviceOperation restores it
        /// after a read has forced it to 1.
        /// </summary>
        protected bool m_initSupFrmMsg;

        /// <summary>
        /// The selected display value slot and its four argument indices, recomputed by
        /// SetDisplayValueIndices.
        /// </summary>
        protected int m_displayValueIndex;
        protected int m_pidx_value;
        protected int m_pidx_unit;
        protected int m_pidx_conv;
        protected int m_pidx_edit;

        protected NE107Info.InformationSet m_statusInfo;
        protected StatusState m_statusState;
        /// <summary>
        /// Raised group indices as boxed ulong values, replaced on every mapping and group status
        /// evaluation.
        /// </summary>
        protected ArrayList m_raisedGroupIndices;

        /// <summary>
        /// Batch size for detailed status requests; it must not exceed the eight slots reserved at
        /// PIDX_DET_GRP_STAT and PIDX_DET_GRP_IDX.
        /// </summary>
        protected int detailed_param_count = 8; // Could be adjusted to an optimal size

        protected ICommControl commControl;

        #endregion

        public NE107Info.InformationSet StatusInformation { get { return m_statusInfo; } }
        public StatusState State { get { return m_statusState; } set { SetState(value); } }

        /// <summary>
        /// True in the two phases where StartNextPhase has asked the framework for a data update
        /// instead of issuing a device read.
        /// </summary>
        public bool AwaitingUpdateFromFramework { get { return (m_readPhase == RP_START) || (m_readPhase == RP_CALC_DEPENDS); } }
        public bool CommEnabled { get { return FunctionArguments[PIDX_COMM_ENABLED].IntValue != 0; } }
        public int UpdateCycle
        {
            get
            {
                // Zero or negative cycle settings are treated as 1.
                return (FunctionArguments[PIDX_UPDATE_CYCLE].IntValue > 0) ? FunctionArguments[PIDX_UPDATE_CYCLE].IntValue : 1;
            }
        }
        public bool BlockCyclicUpdate { get { return FunctionArguments[PIDX_BLOCK_CYCLIC_UPDATE].IntValue != 0; } }

        /// <summary>
        /// Order matters here: commControl must be set before any FunctionArguments access, and the
        /// diagnosis indices depend on the configured display amount. The final SetState(OFFLINE)
        /// clears the status and invalidates the read phase. The suppress flag is taken from
        /// a_args, while everything else is read from the control's array.
        /// </summary>
        public virtual void Initialize(ICommControl a_commControl, IFunctionArgument[] a_args, 
            IAppEnvironment a_env, bool a_readMeasurementValue)
        {
            commControl = a_commControl;
            m_readMeasurementValue = a_readMeasurementValue;
            m_initSupFrmMsg = a_args[PIDX_SUP_FRM_MSG].IntValue != 0;

            m_raisedGroupIndices = new ArrayList();
            SetDisplayValueIndices();

            m_statusInfo = new NE107Info.InformationSet();
            m_statusInfo.LoadCategories(a_env.AppPath);
            m_statusInfo.LoadGroupsAndEvents(a_env.AppPath);

            // Example: amount 3 and start 25 give function id 37, node id 38 and trigger 39.
            PIDX_DIAGNOSIS_FUNCTIONID = PIDX_DISP_VALUE_START + FunctionArguments[PIDX_DISP_VALUE_AMT].IntValue * 4;
            PIDX_DIAGNOSIS_NODEID = PIDX_DIAGNOSIS_FUNCTIONID + 1;
            PIDX_TRIGGER = PIDX_DIAGNOSIS_NODEID + 1;

            SetState(StatusState.OFFLINE);
        }

        /// <summary>
        /// Falls back to slot 0 when the configured index is not below the amount, and turns off
        /// measurement reading when no display values are configured. Example: start 25 and index 1
        /// give value 29, unit 30, conversion 31 and edit 32.
        /// </summary>
        protected virtual void SetDisplayValueIndices()
        {
            m_displayValueIndex = FunctionArguments[PIDX_DISP_VALUE_IDX].IntValue;
            if (FunctionArguments[PIDX_DISP_VALUE_AMT].IntValue == 0) { m_readMeasurementValue = false; }
            if (m_displayValueIndex >= FunctionArguments[PIDX_DISP_VALUE_AMT].IntValue) { m_displayValueIndex = 0; }
            m_pidx_value = PIDX_DISP_VALUE_START + m_displayValueIndex * 4 + 0;
            m_pidx_unit = PIDX_DISP_VALUE_START + m_displayValueIndex * 4 + 1;
            m_pidx_conv = PIDX_DISP_VALUE_START + m_displayValueIndex * 4 + 2;
            m_pidx_edit = PIDX_DISP_VALUE_START + m_displayValueIndex * 4 + 3;
        }

        /// <summary>
        /// A conversion code containing VALUE or BASE is evaluated as a formula over the raw value;
        /// any other code is used as a numeric factor. The result is formatted with the edit code
        /// as a C-style format string. The unit comes from the value argument, not the unit
        /// argument.
        /// </summary>
        protected virtual MeasurementValueInfo FormatMeasurementValue()
        {
            MeasurementValueInfo mv = new MeasurementValueInfo();
            mv.name = FunctionArguments[m_pidx_value].Name;

            double value;
            string conv_code = FunctionArguments[m_pidx_conv].Value;
            // Replace changes the string only when the token is present, so a difference means the
            // code contains it.
            if ((conv_code.CompareTo(conv_code.Replace("VALUE", "")) != 0) ||
                (conv_code.CompareTo(conv_code.Replace("BASE", "")) != 0))
            {
                value = CUnitConversion.CalculateFormula(FunctionArguments[m_pidx_value].DoubleValue, FunctionArguments[m_pidx_conv].Value);
            }
            else
            {
                // Example: raw value 2.5 and conversion code "1000" give 2500.
                value = (FunctionArguments[m_pidx_value].DoubleValue * FunctionArguments[m_pidx_conv].DoubleValue);
            }
            string edit_code = FunctionArguments[m_pidx_edit].Value;
            mv.val = CAnsiCFormatter.formatString(edit_code, value);

            mv.unit = FunctionArguments[m_pidx_value].Unit;

            return mv;
        }

        /// <summary>
        /// OFFLINE and FAILED clear the status and raised groups and set the phase to RP_NONE,
        /// which stops any read in progress. The receiver gets a deep copy, so later reads do not
        /// change what was published.
        /// </summary>
        protected void SetState(StatusState a_state)
        {
            m_statusState = a_state;
            if ((a_state == StatusState.OFFLINE) || (a_state == StatusState.FAILED))
            {
                m_statusInfo.ResetStatus(false);
                m_raisedGroupIndices.Clear();
                InvalidateStateMachine();
            }

            NE107Info.InformationSet newInfoSetCopy = m_statusInfo.DeepClone();

            MeasurementValueInfo measVal = null;
            if (m_readMeasurementValue)
            {
                measVal = FormatMeasurementValue();
            }

            commControl.SetState(newInfoSetCopy, m_statusState, measVal);
        }

        public virtual void InvalidateFunctionArguments()
        {
            // A new GUID each time guarantees the value differs from the previous one.
            FunctionArguments[PIDX_FORCE_UPDATE].Value = Guid.NewGuid().ToString(); // something random to cause an invalidateFunctionArguments call
        }

        /// <summary>
        /// Starts a new read cycle from RP_START; StartNextPhase must be called afterwards to issue
        /// the first request.
        /// </summary>
        public virtual void ResetStateMachine()
        {
            m_statusInfo.ResetStatus(false);
            m_raisedGroupIndices.Clear();
            m_readPhase = RP_START;
            m_readIndex = 0;
        }

        public virtual void InvalidateStateMachine()
        {
            m_readPhase = RP_NONE;
        }

        public virtual void StartNextPhase()
        {
            IFunctionArgument[] args = null;
            switch (m_readPhase)
            {
                case RP_START:
                    // The flag is set before ForceUpdateData so the update carries it. If the flag
                    // is already set, the phase completes at once through ReadFinished, which
                    // moves on to mapping and group status.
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

                case RP_MAPPING_AND_GROUP_STATUS:
                    // Mapping and group status are read together in one request.
                    args = new IFunctionArgument[2] { FunctionArguments[PIDX_MAPPING], FunctionArguments[PIDX_GRP_STAT] };
                    commControl.ReadRequest(args);
                    return;
                    
                case RP_DETAILED_STATUS:
                    // Remaining groups, capped at the batch size. Example: 19 raised groups give 8
                    // at index 0, 8 at index 8 and 3 at index 16.
                    m_entriesToRead = m_raisedGroupIndices.Count - m_readIndex;
                    if (m_entriesToRead < 0) { throw new Exception("m_readIndex is out of bounds"); }
                    if (m_entriesToRead > detailed_param_count) { m_entriesToRead = detailed_param_count; }
                    int measValOffset = 0;
                    // Only the first batch carries unit and value, placed at the front of the
                    // associated tags, so group tags start at offset 2.
                    bool measurementValueMeaningful = (m_readIndex == 0) && MeasurementValueMeaningful();
                    if (measurementValueMeaningful) { measValOffset = 2; }
                    IFunctionArgument[] readBackArgs = new IFunctionArgument[m_entriesToRead];
                    IFunctionArgument[] associatedDeviceTags = new IFunctionArgument[m_entriesToRead + measValOffset];

                    if (measurementValueMeaningful)
                    {
                        SetDisplayValueIndices();
                        associatedDeviceTags[0] = FunctionArguments[m_pidx_unit];
                        associatedDeviceTags[1] = FunctionArguments[m_pidx_value];
                    }

                    for (int i = 0; i < m_entriesToRead; i++)
                    {
                        // Unboxes the ulong group index and writes it into the request slot so the
                        // device knows which group to report.
                        FunctionArguments[PIDX_DET_GRP_IDX + i].IntValue = (int)(ulong)m_raisedGroupIndices[m_readIndex + i];
                        readBackArgs[i] = FunctionArguments[PIDX_DET_GRP_IDX + i];
                        associatedDeviceTags[i + measValOffset] = FunctionArguments[PIDX_DET_GRP_STAT + i];
                    }

                    // With no raised groups, only the measurement value is read; if that is not
                    // meaningful either, the phase completes at once.
                    if (m_entriesToRead > 0)
                    {
                        commControl.ReadRequest(readBackArgs, associatedDeviceTags);
                    }
                    else
                    {
                        if (measurementValueMeaningful)
                        {
                            commControl.ReadRequest(associatedDeviceTags);
                        }
                        else
                        {
                            ReadFinished();
                        }
                    }

                    return;

                case RP_CALC_DEPENDS:
                    commControl.ForceUpdateData(false);

                    return;
                default: // RP_NONE
                    break;
            }
        }

        /// <summary>
        /// Requires measurement reading to be on. It is true when no category is raised; otherwise
        /// only the first raised category decides.
        /// </summary>
        protected virtual bool MeasurementValueMeaningful()
        {
            if (m_readMeasurementValue)
            {
                ArrayList raisedCategories = m_statusInfo.GetRaisedCategories();
                if (raisedCategories.Count == 0) { return true; }
                if (raisedCategories.Count > 0)
                {
                    if (m_statusInfo.MeasurementValueMeaningful(((NE107Info.Category)raisedCategories[0]).ID))
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Identity conversion for native GDC data; protocol subclasses override it.
        /// </summary>
        protected virtual string ConvertMappingToGDC(string mappingFromDevice)
        {
            return mappingFromDevice;
        }

        protected virtual string ConvertStatusToGDC(string statusFromDevice)
        {
            return statusFromDevice;
        }

        /// <summary>
        /// Takes the results of the phase that just completed and picks the next phase. RP_FAILED
        /// and RP_FINISH are handled by ReadFinished.
        /// </summary>
        protected virtual void EvaluateReadPhase()
        {
            switch (m_readPhase)
            {
                case RP_START:
                    m_readPhase = RP_MAPPING_AND_GROUP_STATUS;

                    return;

                case RP_MAPPING_AND_GROUP_STATUS:
                    {
                        bool success = true;
                        {
                            string mapping = ConvertMappingToGDC(FunctionArguments[PIDX_MAPPING].Value);
                            // The mapping must be accepted before group indices are extracted;
                            // either failure fails the read. The out argument replaces
                            // m_raisedGroupIndices.
                            if (m_statusInfo.SetMapping(mapping, true))
                            {
                                if (!m_statusInfo.ExtractRaisedGroupIndices(FunctionArguments[PIDX_GRP_STAT].Value, out m_raisedGroupIndices))
                                {
                                    success = false;
                                }
                            }
                            else
                            {
                                success = false;
                            }
                        }

                        if (success)
                        {
                            m_readPhase = RP_DETAILED_STATUS;
                        }
                        else
                        {
                            m_readPhase = RP_FAILED;
                        }

                    }
                    return;

                case RP_DETAILED_STATUS:
                    {
                        // Applies each status read in the current batch; the first rejected group
                        // stops the loop and fails the read.
                        if (m_entriesToRead > 0)
                        {
                            for (int i = 0; i < m_entriesToRead; i++)
                            {
                                string status = ConvertStatusToGDC(FunctionArguments[PIDX_DET_GRP_STAT + i].Value);
                                if (!m_statusInfo.SetGroupStatus((ulong)m_raisedGroupIndices[m_readIndex + i], status))
                                {
                                    m_readPhase = RP_FAILED;
                                    break;
                                }
                            }
                        }

                        if (m_readPhase != RP_FAILED)
                        {
                            // The phase stays RP_DETAILED_STATUS until every raised group is read,
                            // so each StartNextPhase call requests the next batch. Example: 19
                            // groups move the index 0, 8, 16, 19; zero groups reach CALC_DEPENDS
                            // at once.
                            m_readIndex += m_entriesToRead;
                            if (m_readIndex == m_raisedGroupIndices.Count)
                            {
                                m_readPhase = RP_CALC_DEPENDS;
                            }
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

        /// <summary>
        /// Handles the start of the next read phase, or sets the state to updated 
        /// if the measurement value and the group details were updated
        /// </summary>
        public virtual void ReadFinished()
        {
            // Evaluation runs first so the switch sees the new phase; with RP_NONE the default
            // branch calls StartNextPhase, which then does nothing.
            EvaluateReadPhase();

            switch (m_readPhase)
            {
                case RP_FAILED:
                    ReadFailed(null);
                    return;
                case RP_FINISH:
                    FinishDeviceOperation();

                    SetState(StatusState.UPDATED);

                    return;
                default:
                    StartNextPhase();
                    return;
            }
        }

        /// <summary>
        /// The event arguments are ignored; any failure ends the same way.
        /// </summary>
        public virtual void ReadFailed(ICommunicationItemEventArgs a_args)
        {
            FinishDeviceOperation();

            SetState(StatusState.FAILED);

            return;
        }

        /// <summary>
        /// Runs on both success and failure: it restores the initial suppress flag, then raises the
        /// update event.
        /// </summary>
        protected virtual void FinishDeviceOperation()
        {
            FunctionArguments[PIDX_SUP_FRM_MSG].IntValue = m_initSupFrmMsg ? 1 : 0;

            commControl.RaiseUpdateDataEvent();
        }

    }
}
