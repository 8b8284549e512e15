using System.Collections.Generic;
using IKS.DTM.PrivateFunctions;

namespace NE107Communication
{
    /// <summary>
    /// The read cycle of one bus variant, as NE107CommControl drives it.
    /// </summary>
    public interface ICommStateMachine
    {
        void Initialize(ICommControl a_commControl, IFunctionArgument[] a_args, IAppEnvironment a_env, bool a_readMeasurementValue);
        NE107Info.InformationSet StatusInformation { get; }
        StatusState State { get; set; }
        int TriggerValue { get; }
        bool BlockCyclicUpdate { get; }
        bool CommEnabled { get; }
        int UpdateCycle { get; }
        bool AwaitingUpdateFromFramework { get; }
        void InvalidateFunctionArguments();
        void ResetStateMachine();
        void StartNextPhase();
        void ReadFinished();
        void ReadFailed(ICommunicationItemEventArgs a_args);
        List<IFunctionArgument> MeasurementValues { get; }
        int MeasurementValue { get; set; }
        int DiagnosisFunctionId { get; }
        int DiagnosisNodeId { get; }
    }

    /// <summary>
    /// The control side of the read cycle: the arguments, the device requests and the hand-off of each state.
    /// </summary>
    public interface ICommControl
    {
        IFunctionArgument[] FunctionArguments { get; }
        void SetState(NE107Info.InformationSet a_statusInfo, StatusState a_statusState, MeasurementValueInfo a_measValueInfo);
        void ForceUpdateData(bool a_notifyStatusChangedAfterUpdate);
        void ReadRequest(IFunctionArgument[] a_args);
        void ReadRequest(IFunctionArgument[] a_RequestParameters, IFunctionArgument[] a_args);
        void RaiseUpdateDataEvent();
    }

    public delegate void StateChangedEventHandler(NE107Info.InformationSet a_statusInfo, StatusState a_statusState, MeasurementValueInfo a_measValueInfo, bool a_blockCyclicUpdate);
}
