' Exposes shared entry functions that are called with a function argument array and an application
' environment. Most of them construct a GUI control from those two values and return it as an
' IExternGUIControl. If the constructor throws, the exception is shown in a message box giving the
' assembly, the function, the exception source and the message, and Nothing is returned, so a
' caller must handle a missing control. PW_DeviceStateHART instead maps a status code in argument
' 0 to a code in argument 1 and returns True. No state is kept between calls.
Option Explicit On
Option Strict On

Imports IKS.DTM.PrivateFunctions
Imports System.Reflection
Imports JALDETO.GUI

Namespace HART7
''' <summary>
''' All members are Shared and take the same argument array and environment pair.
''' </summary>
Public Class Methods
    'General------------------------------------------------------------------------------------------------------

#Region "Simulation"

#Region "Current Output Simulation  "

    ''' <summary>
    ''' Returns a CHARTCurrentOutputSimulation2; the calibration control below derives from
    ''' CHARTCurrentOutputSimulation instead.
    ''' </summary>
    Public Shared Function HARTCurrentOutputSimulation(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment) As IKS.DTM.PrivateFunctions.IExternGUIControl
        Try
            ' Arguments and environment are passed through unchanged; what each position means is
            ' decided by the control.
            Return New CHARTCurrentOutputSimulation2(a_args, a_env)
        Catch ex As Exception
            'SET_EXCEPTION
            Dim className As String = "Exception occured in " & System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod().Name
            'SET_EXCEPTION
            Dim exMessage As String = "Exception occured in " & vbCrLf & "Assembly: " & System.Reflection.Assembly.GetExecutingAssembly.ToString & vbCrLf & "Function: " & System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & "Exception Source: " & ex.Source & vbCrLf & "Exception Message: " & ex.Message
            ' The caption names HART7.Methods and this function, because GetCurrentMethod reflects
            ' the running method; the body adds the assembly, the exception source and the
            ' message.
            a_env.ShowMessage(exMessage, className, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error, Windows.Forms.MessageBoxDefaultButton.Button1)
            ' Nothing tells the caller that no control was built.
            Return Nothing
        End Try
    End Function
#End Region

#Region "Current Output Calibration"

    ''' <summary>
    ''' Builds the calibration panel; with five arguments it uses its built-in texts, otherwise it
    ''' reads arguments 5 and 6.
    ''' </summary>
    Public Shared Function HARTCurrentOutputCalibration(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment) As IKS.DTM.PrivateFunctions.IExternGUIControl
        Try
            ' Construction runs InitializeComponent and MyInitialize2, so an exception from
            ' building controls, reading arguments or setting the language is caught below.
            Return New CHARTCurrentOutputCalibration(a_args, a_env)
        Catch ex As Exception
            'SET_EXCEPTION
            Dim className As String = "Exception occured in " & System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod().Name
            'SET_EXCEPTION
            Dim exMessage As String = "Exception occured in " & vbCrLf & "Assembly: " & System.Reflection.Assembly.GetExecutingAssembly.ToString & vbCrLf & "Function: " & System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & "Exception Source: " & ex.Source & vbCrLf & "Exception Message: " & ex.Message
            ' Same message layout as the other factories, with this function's name in the
            ' caption.
            a_env.ShowMessage(exMessage, className, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error, Windows.Forms.MessageBoxDefaultButton.Button1)
            Return Nothing
        End Try
    End Function
#End Region

#End Region
    ''' <summary>
    ''' Constructs CDiagnosis with the arguments as given and reports constructor errors the same
    ''' way.
    ''' </summary>
    Public Shared Function HARTDiagnosis(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment) As IKS.DTM.PrivateFunctions.IExternGUIControl
        Try
            Return New CDiagnosis(a_args, a_env)
        Catch ex As Exception
            'SET_EXCEPTION
            Dim className As String = "Exception occured in " & System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod().Name
            'SET_EXCEPTION
            Dim exMessage As String = "Exception occured in " & vbCrLf & "Assembly: " & System.Reflection.Assembly.GetExecutingAssembly.ToString & vbCrLf & "Function: " & System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & "Exception Source: " & ex.Source & vbCrLf & "Exception Message: " & ex.Message
            a_env.ShowMessage(exMessage, className, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error, Windows.Forms.MessageBoxDefaultButton.Button1)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for CDiagnosisOverview; only the constructed type differs.
    ''' </summary>
    Public Shared Function HARTDiagnosisOverview(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment) As IKS.DTM.PrivateFunctions.IExternGUIControl
        Try
            Return New CDiagnosisOverview(a_args, a_env)
        Catch ex As Exception
            'SET_EXCEPTION
            Dim className As String = "Exception occured in " & System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod().Name
            'SET_EXCEPTION
            Dim exMessage As String = "Exception occured in " & vbCrLf & "Assembly: " & System.Reflection.Assembly.GetExecutingAssembly.ToString & vbCrLf & "Function: " & System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & "Exception Source: " & ex.Source & vbCrLf & "Exception Message: " & ex.Message
            a_env.ShowMessage(exMessage, className, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error, Windows.Forms.MessageBoxDefaultButton.Button1)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Translates the status value in argument 0 into the code stored in argument 1: 0 and 1 pass
    ''' through, 8 gives 3, 16 gives 4 and 32 gives 7.
    ''' </summary>
    Public Shared Function PW_DeviceStateHART(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
        ' This is a match on the whole value, not a bit test, so a value such as 9 matches no case
        ' and argument 1 keeps whatever it held.
        Select Case (a_args(0).IntValue)
            Case 0
                a_args(1).IntValue = 0
            Case 1
                a_args(1).IntValue = 1
            Case 8
                a_args(1).IntValue = 3
            Case 16 'this shouldn't appear because "more status available" is automatically polled
                a_args(1).IntValue = 4
            Case 32
                a_args(1).IntValue = 7
        End Select
        ' True is returned whatever the input, even when argument 1 was not written.
        Return True
    End Function

#Region "Flow Simulation   -------------------------------------------------------------------------------------------------------------------------------------------------------------"

    ''' <summary>
    ''' Constructs CFlowSimulation; on failure the caption names HARTFlowSimulation and Nothing is
    ''' returned.
    ''' </summary>
    Public Shared Function HARTFlowSimulation(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment) As IKS.DTM.PrivateFunctions.IExternGUIControl
        Try
            Return New CFlowSimulation(a_args, a_env)
        Catch ex As Exception
            'SET_EXCEPTION
            Dim className As String = "Exception occured in " & System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod().Name
            'SET_EXCEPTION
            Dim exMessage As String = "Exception occured in " & vbCrLf & "Assembly: " & System.Reflection.Assembly.GetExecutingAssembly.ToString & vbCrLf & "Function: " & System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & "Exception Source: " & ex.Source & vbCrLf & "Exception Message: " & ex.Message
            a_env.ShowMessage(exMessage, className, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error, Windows.Forms.MessageBoxDefaultButton.Button1)
            Return Nothing
        End Try
    End Function
#End Region

#Region "Temperature Simulation   -------------------------------------------------------------------------------------------------------------------------------------------------------------"

    ''' <summary>
    ''' Constructs CTempSimulation with the same error handling as the other factories.
    ''' </summary>
    Public Shared Function HARTTemperatureSimulation(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment) As IKS.DTM.PrivateFunctions.IExternGUIControl
        Try
            Return New CTempSimulation(a_args, a_env)
        Catch ex As Exception
            'SET_EXCEPTION
            Dim className As String = "Exception occured in " & System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod().Name
            'SET_EXCEPTION
            Dim exMessage As String = "Exception occured in " & vbCrLf & "Assembly: " & System.Reflection.Assembly.GetExecutingAssembly.ToString & vbCrLf & "Function: " & System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & "Exception Source: " & ex.Source & vbCrLf & "Exception Message: " & ex.Message
            a_env.ShowMessage(exMessage, className, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error, Windows.Forms.MessageBoxDefaultButton.Button1)
            Return Nothing
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Constructs CGenericSimulation; only the constructor call sits inside the Try, so only its
    ''' exceptions are reported.
    ''' </summary>
    Public Shared Function HARTGenericSimulation(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment) As IKS.DTM.PrivateFunctions.IExternGUIControl
        Try
            Return New CGenericSimulation(a_args, a_env)
        Catch ex As Exception
            'SET_EXCEPTION
            Dim className As String = "Exception occured in " & System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod().Name
            'SET_EXCEPTION
            Dim exMessage As String = "Exception occured in " & vbCrLf & "Assembly: " & System.Reflection.Assembly.GetExecutingAssembly.ToString & vbCrLf & "Function: " & System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & "Exception Source: " & ex.Source & vbCrLf & "Exception Message: " & ex.Message
            a_env.ShowMessage(exMessage, className, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error, Windows.Forms.MessageBoxDefaultButton.Button1)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Constructs CTotSimulation with the same error handling and Nothing on failure.
    ''' </summary>
    Public Shared Function HARTTotSimulation(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment) As IKS.DTM.PrivateFunctions.IExternGUIControl
        'totalizer
        Try
            Return New CTotSimulation(a_args, a_env)
        Catch ex As Exception
            'SET_EXCEPTION
            Dim className As String = "Exception occured in " & System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod().Name
            'SET_EXCEPTION
            Dim exMessage As String = "Exception occured in " & vbCrLf & "Assembly: " & System.Reflection.Assembly.GetExecutingAssembly.ToString & vbCrLf & "Function: " & System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & "Exception Source: " & ex.Source & vbCrLf & "Exception Message: " & ex.Message
            a_env.ShowMessage(exMessage, className, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error, Windows.Forms.MessageBoxDefaultButton.Button1)
            Return Nothing
        End Try
    End Function

End Class
End Namespace
