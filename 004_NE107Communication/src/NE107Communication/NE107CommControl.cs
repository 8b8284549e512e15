/*
 * Drives cyclic reading of a device's NE107 status through an ICommStateMachine and passes each
 * resulting state to a virtual StateChanged hook that subclasses use for display. A one-shot
 * update timer starts a cycle in m_updateTimer_Elapsed, which opens the connection, sets READING
 * and starts the machine's first phase. Finished or failed transaction batches of the base class
 * return through ReadPhaseSucceeded and ReadPhaseFailed, and SetState re-arms the timer once a
 * cycle ends as UPDATED or FAILED. UpdateDataToExternalControl reacts to framework updates, and a
 * one-second watchdog aborts a read silent for 20 seconds.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Resources;
using System.Reflection;

using JALDETO.GUI;
using DTM_LIB;
using IKS.DTM.PrivateFunctions;

namespace NE107Communication
{
    public class NE107CommControl : CJaldetoAuxPrivateGUIComm, ICommControl
    {
        /// <summary>
        /// Bit flags combined in m_flags; the first two come from the constructor argument, while
        /// FLAG_COMM_ENABLED is set or cleared by UpdateDataToExternalControl so that it follows
        /// csm.CommEnabled.
        /// </summary>
        public const UInt32 FLAG_TIMER_ENABLED = 0x00000001;
        public const UInt32 FLAG_READ_MEASUREMENT_VALUE = 0x00000002;
        public const UInt32 FLAG_COMM_ENABLED = 0x00000004;
        private UInt32 m_flags;
        protected ImageList m_imageList;
        /// <summary>
        /// Time in DateTime ticks (100 ns each) of the last state report or finished read batch;
        /// the watchdog measures a stalled READING phase from this value.
        /// </summary>
        private long    m_lastCommTicks;
        /// <summary>
        /// One-shot timer (AutoReset false) that starts each read cycle; SetState restarts it after
        /// every finished cycle, so the period runs from the end of one read to the start of the
        /// next.
        /// </summary>
        private System.Timers.Timer m_updateTimer;
        private Timer m_watchDogTimer;
        private System.ComponentModel.IContainer components;
        private string m_instanceGUID;
        /// <summary>
        /// Raised by ForceUpdateData or a blocked update; UpdateDataToExternalControl consumes it
        /// by re-assigning csm.State once.
        /// </summary>
        private bool m_notifyStatusChangedAfterUpdate;
        /// <summary>
        /// Tracks whether openConnection succeeded and closeConnection has not run since, so each
        /// of them is called only once per open session.
        /// </summary>
        private bool m_connectionOpen;
        public UInt32 Flags
        {
            get { return m_flags; }
        }

        public NE107CommControl()
        {
            InitializeComponent();
        }

        public NE107CommControl(ICommStateMachine a_csm, IFunctionArgument[] a_args, IAppEnvironment a_env, UInt32 a_flags) :
            base(a_args, a_env)
        {
            csm = a_csm;
            // The state machine is initialised first, with this control as owner; the
            // read-measurement bit of the flags is passed on as a bool.
            csm.Initialize(this, a_args, a_env, (a_flags & FLAG_READ_MEASUREMENT_VALUE) != 0);
            m_instanceGUID = Guid.NewGuid().ToString();
            m_flags = a_flags;
            m_notifyStatusChangedAfterUpdate = false;
            m_lastCommTicks = 0;
            m_connectionOpen = false;
            ShowErrorDlg = false;
            InitializeComponent();
            m_imageList = csm.StatusInformation.LoadIcons(a_env.AppPath);
            // Seeds the last trigger value so the first UpdateDataToExternalControl does not see
            // it as changed.
            lastTriggerValue = csm.TriggerValue;
            // Finished and failed transaction batches of the base class feed the state machine
            // through these handlers; Dispose removes them again.
            CommTransactionsFinished += new CJaldetoAuxPrivateGUIComm.CommTransactionsFinishedEventHandler(ReadPhaseSucceeded);
            CommTransactionsFinishedWithError += new CJaldetoAuxPrivateGUIComm.CommTransactionsFinishedWithErrorEventHandler(ReadPhaseFailed);
        }

        /// <summary>
        /// Stops the watchdog first so no further tick queues work during teardown, then closes any
        /// open connection without forcing the OFFLINE state.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (m_watchDogTimer != null)
            {
                m_watchDogTimer.Tick -= new System.EventHandler(m_watchDogTimer_Tick);
                m_watchDogTimer.Stop();
                m_watchDogTimer = null;
            }
            CommTransactionsFinished -= new CJaldetoAuxPrivateGUIComm.CommTransactionsFinishedEventHandler(ReadPhaseSucceeded);
            CommTransactionsFinishedWithError -= new CJaldetoAuxPrivateGUIComm.CommTransactionsFinishedWithErrorEventHandler(ReadPhaseFailed);
            CloseConnection(true);
            base.Dispose(disposing);
        }

        public IFunctionArgument[] FunctionArguments
        {
            get
            {
                return base.FunctionArguments;
            }
        }

        /// <summary>
        /// Records activity for the watchdog, re-arms the one-shot timer when a cycle has ended as
        /// UPDATED or FAILED and the timer flag is set, and hands the state to the StateChanged
        /// hook.
        /// </summary>
        public void SetState(NE107Info.InformationSet statusInfo, StatusState statusState, MeasurementValueInfo measValueInfo)
        {
            m_lastCommTicks = DateTime.Now.Ticks;
            if (((statusState == StatusState.UPDATED) || (statusState == StatusState.FAILED)) &&
                ((m_flags & FLAG_TIMER_ENABLED) != 0))
                m_updateTimer.Start();
            this.StateChanged(statusInfo, statusState, measValueInfo, csm.BlockCyclicUpdate);
        }

        public void RaiseUpdateDataEvent()
        {
            base.RaiseUpdateDataEvent();
        }
        public void ReadRequest(IFunctionArgument a_arg)
        {
            base.ReadFromDevice(a_arg);
        }
        public void ReadRequest(IFunctionArgument[] a_args)
        {
            base.ReadFromDevice(a_args);
        }
        public void ReadRequest(IFunctionArgument[] a_RequestParameters, IFunctionArgument a_arg) 
        {
            base.ReadFromDevice(a_RequestParameters, a_arg);
        }
        public void ReadRequest(IFunctionArgument[] a_RequestParameters, IFunctionArgument[] a_arg)
        {
            base.ReadFromDevice(a_RequestParameters, a_arg);
        }
        #region NE107Controls to be called when the state of the device has changed
        /// <summary>
        /// Empty hook for subclasses; NE107IdentAreaControl overrides it to redraw its status
        /// panel.
        /// </summary>
        protected virtual void StateChanged(NE107Info.InformationSet statusInfo, StatusState statusState, MeasurementValueInfo measValueInfo, bool blockCyclicUpdate)
        {
        }
        #endregion

        /// <summary>
        /// Triggers an update of the subscreen.
        /// </summary>
        /// <param name="a_notifyStatusChangedAfterUpdate"> true, if the StatusChanged event of the main screen should be raised
        /// after the update operation.</param>
        public void ForceUpdateData(bool a_notifyStatusChangedAfterUpdate)
        {
            // The flag is only raised here, never cleared, so a request still pending from an
            // earlier call survives a call with false.
            if (a_notifyStatusChangedAfterUpdate)
                m_notifyStatusChangedAfterUpdate = true;
            csm.InvalidateFunctionArguments();
            RaiseUpdateDataEvent();
        }

        /// <summary>
        /// Starts a read cycle at once, with the same guards as a timer tick.
        /// </summary>
        public void UpdateStatusManually()
        {
            m_updateTimer_Elapsed(null, null);
        }

        private void ReadPhaseSucceeded()
        {
            m_lastCommTicks = DateTime.Now.Ticks;
            csm.ReadFinished();
        }

        /// <summary>
        /// After a failed read the connection is closed, but the state is left to csm.ReadFailed.
        /// </summary>
        private void ReadPhaseFailed(ICommunicationItemEventArgs a_args)
        {
            csm.ReadFailed(a_args);
            CloseConnection(true);
        }

        /// <summary>
        /// Returns true when a connection is already open or opens now; a missing communication
        /// object or a failed open sets the machine OFFLINE and returns false.
        /// </summary>
        private bool OpenConnection()
        {
            if (ICommunication == null)
            {
                csm.State = StatusState.OFFLINE;
                return false;
            }
            if (!m_connectionOpen)
            {
                m_connectionOpen = true;
                if (!ICommunication.openConnection(TValidateType.eMinimumValidate))
                {
                    m_connectionOpen = false;
                    csm.State = StatusState.OFFLINE;
                    return false;
                }
            }
            return true;
        }
        /// <summary>
        /// With dontGoToOfflineState true only the connection is closed; false also forces
        /// csm.State to OFFLINE, even when nothing was open.
        /// </summary>
        private void CloseConnection(bool dontGoToOfflineState)
        {
            if ((ICommunication != null) && m_connectionOpen)
            {
                m_connectionOpen = false;
                ICommunication.closeConnection();
            }
            if (!dontGoToOfflineState)
                csm.State = StatusState.OFFLINE;
        }

        protected void Reread()
        {
            m_updateTimer_Elapsed(null, null);
        }

        private void m_updateTimer_Elapsed(object sender, System.Timers.ElapsedEventArgs e)
        {
            // Timer ticks already arrive on the UI thread through SynchronizingObject; other
            // callers are marshalled here with Invoke.
            if (this.InvokeRequired)
            {
                System.Timers.ElapsedEventHandler d = new System.Timers.ElapsedEventHandler(m_updateTimer_Elapsed);
                this.Invoke(d, new object[] { sender, e });
            }
            else
            {
                // A cycle starts only when arguments exist, no read is running, cyclic update is
                // not blocked and the connection opens; otherwise the call returns and the
                // one-shot timer is not restarted here.
                if (FunctionArguments == null)
                    return;
                if (csm.State == StatusState.READING)
                    return;
                if (csm.BlockCyclicUpdate)
                    return;
                if (!OpenConnection())
                    return;
                // READING is set before the phase starts, so a repeated call returns at the
                // READING check.
                csm.State = StatusState.READING;
                csm.ResetStateMachine();
                csm.StartNextPhase();
            }
        }

        public override void UpdateDataToExternalControl(IFunctionArgument[] a_parameters, IAppEnvironment a_env)
        {
            base.UpdateDataToExternalControl(a_parameters, a_env);

            if (m_notifyStatusChangedAfterUpdate)
            {
                m_notifyStatusChangedAfterUpdate = false;
                // Assigning the current state to itself runs the State setter again without
                // changing the value.
                csm.State = csm.State;
            }

            // determine whether comm stuff is enabled or not
            UInt32 flags = m_flags;
            // Keeps FLAG_COMM_ENABLED equal to csm.CommEnabled; comparing with the saved copy
            // reveals a switch in either direction.
            if (csm.CommEnabled)
                m_flags |= FLAG_COMM_ENABLED;
            else
                m_flags &= ~FLAG_COMM_ENABLED;
            bool commConfigChanged = (flags != m_flags);
            if (commConfigChanged)
            {
                if ((m_flags & FLAG_COMM_ENABLED) != 0)
                {
                    if (ICommunication == null)
                        csm.State = StatusState.OFFLINE;
                }
                else
                {
                    // Switching communication off stops cycling, closes the connection and forces
                    // OFFLINE.
                    m_updateTimer.Stop();
                    CloseConnection(false);
                }
            }
            // The interval follows csm.UpdateCycle in seconds, e.g. an UpdateCycle of 5 gives 5000
            // ms; it is only adjusted while communication is enabled.
            if (((m_flags & FLAG_COMM_ENABLED) != 0) && (m_updateTimer.Interval != csm.UpdateCycle * 1000))
                m_updateTimer.Interval = csm.UpdateCycle * 1000;

            // determine, if trigger value has changed
            bool triggerChanged = (lastTriggerValue != csm.TriggerValue);
            lastTriggerValue = csm.TriggerValue;
            // While updates are blocked the timer is disabled, the connection closed and OFFLINE
            // forced; the pending notification makes the next update re-assign the state.
            if (csm.BlockCyclicUpdate)
            {
                m_notifyStatusChangedAfterUpdate = true;
                m_updateTimer.Enabled = false;
                CloseConnection(false);
            }

            if (ICommunication == null)
            {
                // Without a communication object OFFLINE is forced once, or again after a
                // comm-enabled switch, and the update ends there.
                if ((csm.State != StatusState.OFFLINE) || commConfigChanged)
                {
                    m_connectionOpen = false;
                    csm.State = StatusState.OFFLINE;
                    return;
                }
            }
            // A new cycle starts here when the timer is idle and the machine is OFFLINE, or
            // whenever the trigger value changed, provided communication exists, is enabled and is
            // not blocked.
            if ((!m_updateTimer.Enabled || triggerChanged) && (ICommunication != null) &&
                ((csm.State == StatusState.OFFLINE) || triggerChanged) && !csm.BlockCyclicUpdate)
            {
                if ((m_flags & FLAG_COMM_ENABLED) == 0)
                    return;
                // trigger starting state machine
                m_updateTimer_Elapsed(this, null);
                return;
            }
            // Otherwise a state machine that waits for this framework update is moved on as if a
            // read batch had finished.
            if (csm.AwaitingUpdateFromFramework)
                ReadPhaseSucceeded();
        }

        public override void UpdateDataFromExternalControl(IFunctionArgument[] a_parameters, IAppEnvironment a_env)
        {
            base.UpdateDataFromExternalControl(a_parameters, a_env);
        }


        /// <summary>
        /// Runs every second; returns in design mode and before the window handle exists, because
        /// BeginInvoke needs a handle.
        /// </summary>
        private void m_watchDogTimer_Tick(object sender, EventArgs e)
        {
            System.Windows.Forms.MethodInvoker invoker = null;

            if (m_watchDogTimer == null) return;
            if (DesignMode)
                return;

            if (!IsHandleCreated)
                return;

            if (invoker == null)
            {
                invoker = delegate()
                {
                    if (csm.State != StatusState.READING)
                        return;
                    // Read operation is stalled, try to abort it
                    long ticks = DateTime.Now.Ticks;
                    // If the clock went back, the baseline moves to now so the difference cannot
                    // be negative.
                    if (ticks < m_lastCommTicks)
                        m_lastCommTicks = ticks;
                    // 200,000,000 ticks of 100 ns are 20 seconds; after that the connection is
                    // closed with OFFLINE, the transaction counter is reset and a fresh update is
                    // forced.
                    if ((ticks - m_lastCommTicks) >= (100000000 * 2))
                    {
                        CloseConnection(false);
                        ResetTransactionCounter();
                        ForceUpdateData(false);
                    }
                };
            }

            // Queues the check on the UI thread without waiting for it.
            BeginInvoke(invoker);
        }

        /// <summary>
        /// Each ReadFromDevice overload resets the transaction counter right after the base request
        /// when no communication object exists.
        /// </summary>
        protected override void ReadFromDevice(IFunctionArgument a_arg)
        {
            base.ReadFromDevice(a_arg);
            if (ICommunication == null)
                ResetTransactionCounter();
        }

        protected override void ReadFromDevice(IFunctionArgument[] a_RequestParameters)
        {
            base.ReadFromDevice(a_RequestParameters);
            if (ICommunication == null)
                ResetTransactionCounter();
        }

        protected override void ReadFromDevice(IFunctionArgument[] a_RequestParameters, IFunctionArgument a_arg)
        {
            base.ReadFromDevice(a_RequestParameters, a_arg);
            if (ICommunication == null)
                ResetTransactionCounter();
        }

        protected override void ReadFromDevice(IFunctionArgument[] a_RequestParameters, IFunctionArgument[] a_args)
        {
            base.ReadFromDevice(a_RequestParameters, a_args);
            if (ICommunication == null)
                ResetTransactionCounter();
        }
        /// <summary> 
        /// Required method for "Designer"-support - 
        /// don't alter the content of this method per editor 
        /// </summary> 

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.m_updateTimer = new System.Timers.Timer();
            this.m_watchDogTimer = new System.Windows.Forms.Timer(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.m_updateTimer)).BeginInit();
            this.m_updateTimer.AutoReset = false;
            this.m_updateTimer.Interval = 10000;
            this.m_updateTimer.SynchronizingObject = this;
            this.m_updateTimer.Elapsed += new System.Timers.ElapsedEventHandler(this.m_updateTimer_Elapsed);
            this.m_watchDogTimer.Enabled = true;
            this.m_watchDogTimer.Interval = 1000;
            this.m_watchDogTimer.Tick += new System.EventHandler(m_watchDogTimer_Tick);
            this.Name = "NE107CommControl";
            ((System.ComponentModel.ISupportInitialize)(this.m_updateTimer)).EndInit();

        }
        /// <summary>
        /// Shared with subclasses, which read its measurement values, diagnosis ids and selected
        /// measurement value.
        /// </summary>
        protected ICommStateMachine csm;
        /// <summary>
        /// Trigger value seen at the last framework update; a difference starts an immediate read.
        /// </summary>
        protected int lastTriggerValue;
    }

    /// <summary>
    /// Class holding data for the measurement value displayed by the ident area controls.
    /// </summary>
    public class MeasurementValueInfo
    {
        /// <summary>
        /// UpdateStatusInfo shows these as name, a colon, the value, a space and the unit.
        /// </summary>
        public string name;
        public string val;
        public string unit;
    }
}
