// Stand-in for the DTM framework's private-function contract (IKS.DTM.PrivateFunctions): the arguments, the
// application environment, the device communication and the hosted GUI control that the DTM's functions use.
// Written from the callers in this project; only the members they call.
using System;
using System.Windows.Forms;

namespace IKS.DTM
{
}

namespace IKS.DTM.PrivateFunctions
{
    [Flags]
    public enum TParameterFlags
    {
        None = 0,
        NC_Read = 1,
        NC_Write = 2,
        Invisible = 4,
        Selectable = 8,
        Writeable = 16,
        ERROR_RANGE = 32,
        UnFinished = 64
    }

    [Flags]
    public enum TTreeItemFlags
    {
        None = 0,
        Invisible = 1,
        Selectable = 2,
        Writeable = 4
    }

    public enum TValidateType { eMinimumValidate = 0, ValidateByEnter = 1, Write = 2 }
    public enum TCurrentAction { None = 0, Online = 1, Offline = 2 }
    public enum TOperationPhase { None = 0, Engineering = 1, Operation = 2 }
    public enum TSeverity { Info = 0, Warning = 1, Error = 2 }
    public enum AsyncOperationResult { Succeeded = 0, Failed = 1, Aborted = 2 }

    public interface IFunctionArgument
    {
        string Name { get; }
        string ID { get; }
        string Unit { get; }
        string Range { get; }
        string HelpID { get; }
        string CommunicationItem { get; }
        string Value { get; set; }
        string DisplayValue { get; }
        int IntValue { get; set; }
        double DoubleValue { get; set; }
        TParameterFlags ParameterFlags { get; set; }
        TTreeItemFlags TreeItemFlags { get; set; }
        string ErrorMessage { get; set; }
    }

    public interface IApplicationRemoteControl { }
    public interface IPropertyStore { }

    public interface IAppEnvironment
    {
        IApplicationRemoteControl ApplicationRemoteControl { get; }
        string AppPath { get; }
        string AppropriateGuiLabel { get; }
        ICommunication Communication { get; }
        TCurrentAction CurrentAction { get; }
        object GetConfigValue(string astrKey, object aDefaultValue);
        object GetObjectFromToken(string a_strToken);
        IPropertyStore GetPropertyStore(string a_strName, bool a_bPersistent);
        string Language { get; }
        TOperationPhase OperationPhase { get; }
        bool PrivateDialogEnabled { get; }
        DialogResult ShowMessage(string a_strMessage, string a_strCaption, MessageBoxButtons a_buttons, MessageBoxIcon a_Icon, MessageBoxDefaultButton a_defaultButton);
        string SystemTag { get; }
        void TraceMessage(string a_strMessage, TSeverity a_severity);
        int UserLevel { get; }
        string VersionInformationName { get; }
        string GetDictionaryText(string a_strKey);
        string[,] GetRawTable(string a_strTableName);
    }

    public interface ICommunicationItemEventArgs
    {
        string Item { get; }
        int[] ResponseCode { get; }
        string ResponseCodeText { get; }
    }

    public interface IReadItemEventArgs
    {
        string Item { get; }
        string Value { get; }
    }

    public delegate void ReadAsyncEventHandler(IReadItemEventArgs a_args);
    public delegate void ErrorAsyncEventHandler(ICommunicationItemEventArgs a_args);
    public delegate void WriteAsyncEventHandler(ICommunicationItemEventArgs a_args);
    public delegate void ProgressDelegate(int a_nProgressPercent, string a_strErrorMsg);

    /// <summary>The device channel. Answers come asynchronously, one event per item.</summary>
    public interface ICommunication
    {
        bool openConnection(TValidateType a_type);
        void closeConnection();
        void readAsyncGroup(string[] a_items);
        /// <summary>Reads items after putting the request data of a command into the device.</summary>
        void readAsyncGroup(string[] a_items, string[] a_requestItems, string[] a_requestValues);
        void writeAsyncGroup(string[] a_items, string[] a_values);
        void abortAllAsync();
        void readCompleteDeviceAsync(ProgressDelegate a_progress);
        event ReadAsyncEventHandler ReadAsyncEvent;
        event WriteAsyncEventHandler WriteAsyncEvent;
        event ErrorAsyncEventHandler ErrorAsyncEvent;
    }

    public class OpenDTMFunctionNodeEventArgs : EventArgs
    {
        public OpenDTMFunctionNodeEventArgs(string a_functionId, string a_nodeId)
        {
            FunctionId = a_functionId;
            NodeId = a_nodeId;
        }
        public string FunctionId { get; private set; }
        public string NodeId { get; private set; }
    }

    public class OpenDTMFunctionNodeRequestedEventArgs : OpenDTMFunctionNodeEventArgs
    {
        public OpenDTMFunctionNodeRequestedEventArgs(string a_functionId, string a_nodeId) : base(a_functionId, a_nodeId) { }
    }

    public class ReadWriteRequestEventArgs : EventArgs { }

    public delegate void UpdateDataEventHandler(object sender, EventArgs a_args);
    public delegate void OpenDTMFunctionNodeRequestedEventHandler(object sender, OpenDTMFunctionNodeEventArgs a_Args);
    public delegate void ReadWriteRequestedEventHandler(object sender, ReadWriteRequestEventArgs a_Args);

    public interface IExternGUIControl
    {
        Control ExternControl { get; }
        bool Locked { get; set; }
        bool Close();
        void SetLanguage(string a_strLanguage);
        void UpdateDataFromExternalControl(IFunctionArgument[] a_parameters, IAppEnvironment a_env);
        void UpdateDataToExternalControl(IFunctionArgument[] a_parameters, IAppEnvironment a_env);
        void OperationCompleted(AsyncOperationResult a_Result);
        event UpdateDataEventHandler updateDataEvent;
        event OpenDTMFunctionNodeRequestedEventHandler OpenDTMFunctionNodeRequestedEvent;
        event ReadWriteRequestedEventHandler ReadWriteRequestedEvent;
    }
}
