' Exposes shared entry points that a host calls by name, each taking an argument array and an
' environment object and forwarding them to one other class. Some construct a GUI control and
' return it as IExternGUIControl, while others call a shared helper and return its Boolean or
' String result. Nearly every wrapper puts that single call in a Try block; on an exception it
' builds a text from the exception's Source and Message, shows it through a_env.ShowMessage, and
' returns Nothing or False so the host gets a failure value instead of an exception. The three
' output simulations take chosen entries of a_args by index constants, wrap each in a new argument
' object, and give them to a simulation control that is then wrapped by CIOSimulation together
' with the full array. The class holds no state between calls; the only data it changes is the
' argument objects it is handed.
Option Explicit On

Imports System.Windows.Forms
Imports IKS.DTM
Imports JALDETO.GUI.DeviceFunctions.IOSimulation.ParamIndex
Imports JALDETO.GUI

#Const SIMULATION = 1

Namespace PrFunc_HART45Optiswirl4200


    ''' <summary>
    ''' Marked not CLS-compliant, so the compiler does not check its public signatures for CLS
    ''' rules; the interface types in those signatures come from the referenced libraries.
    ''' </summary>
    <CLSCompliant(False)>
    Public Class CFunctionCalls
        ''' <summary>
        ''' Zero-based index into a_args of the value given to the status output simulation; a_args
        ''' must hold at least 10 entries, or the lookup throws and the catch block returns Nothing.
        ''' </summary>
        Private Const PARAM_OUTPUT_LEVEL As Integer = 9
        ''' <summary>
        ''' Index into a_args for the frequency simulation; it is the same position, 9, that the
        ''' status and pulse simulations read, so each of them takes its first value from the tenth
        ''' argument.
        ''' </summary>
        Private Const PARAM_FREQUENCY_VALUE As Integer = 9
        ''' <summary>
        ''' Index of the value placed first in the pulse simulation's argument pair; with
        ''' PARAM_PULSE_TEST_TIME the pulse simulation reads a_args(9) and a_args(10), so it needs
        ''' at least 11 entries.
        ''' </summary>
        Private Const PARAM_NUMBER_OF_PULSES As Integer = 9
        ''' <summary>
        ''' Index of the value placed second in the pulse simulation's argument pair.
        ''' </summary>
        Private Const PARAM_PULSE_TEST_TIME As Integer = 10

        ' Define an Extern-Function
        Public Shared Function ViewCurrentOutputSettings(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As PrivateFunctions.IExternGUIControl
            ' Only the constructor call sits inside the Try, so only failures while building the
            ' control are caught here; errors the control raises later reach whoever calls into
            ' it.
            Try
                Return New CViewCurrentOutputSettings(a_args, a_env)
            Catch ex As Exception
                ' The report joins a fixed prefix, ex.Source and ex.Message into one line, with no
                ' separator between the source text and the word Message.
                Dim strError As String = ("Error: ViewCurrentOutputSettingsSource:  " + ex.Source + "Message: ") & ex.Message
                ' ShowMessage gets the text first and the caption second, followed by an OK
                ' button, an Asterisk icon and the first button as default; every other wrapper
                ' here uses the same argument order.
                a_env.ShowMessage(strError, "An Exception occured in Function ViewCurrentOutputSettings", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Same pattern as the view wrapper: build a COneCommandReset from the host's arguments, or
        ''' show the error and return Nothing.
        ''' </summary>
        Public Shared Function OneCommandReset(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As PrivateFunctions.IExternGUIControl
            Try
                Return New COneCommandReset(a_args, a_env)
            Catch ex As Exception
                Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod.Name
                Dim strError As String = ("Error: OneCommandResetSource:  " + ex.Source + "Message: ") & ex.Message
                a_env.ShowMessage(strError, "An Exception occured in Function Cancel Pending Edit Session", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Returns True whenever InitializeWizard.InitializeLiquids finishes without throwing; the
        ''' helper returns nothing to check, so True means only that no exception occurred. On an
        ''' exception the message is shown first and then False is returned.
        ''' </summary>
        Public Shared Function InitializeWizardLiquids(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As Boolean
            Try
                InitializeWizard.InitializeLiquids(a_args, a_env)
                Return True
            Catch ex As Exception
                Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod.Name
                Dim strError As String = ("Error: InitializeLiquidsSource:  " + ex.Source + "Message: ") & ex.Message
                a_env.ShowMessage(strError, "An Exception occured in Function InitializeLiquids", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Same contract as the liquids wrapper, forwarding to
        ''' InitializeWizard.InitializeSaturatedSteam: True if it returns normally, False after
        ''' showing the error.
        ''' </summary>
        Public Shared Function InitializeWizardSaturatedSteam(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As Boolean
            Try
                InitializeWizard.InitializeSaturatedSteam(a_args, a_env)
                Return True
            Catch ex As Exception
                Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod.Name
                Dim strError As String = ("Error: SaturatedSteamSource:  " + ex.Source + "Message: ") & ex.Message
                a_env.ShowMessage(strError, "An Exception occured in Function SaturatedSteam", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Forwards to InitializeWizard.InitializeSuperheatedSteam; True on normal return, False
        ''' after the message box.
        ''' </summary>
        Public Shared Function InitializeWizardSuperheatedSteam(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As Boolean
            Try
                InitializeWizard.InitializeSuperheatedSteam(a_args, a_env)
                Return True
            Catch ex As Exception
                Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod.Name
                Dim strError As String = ("Error: InitializeWizardSuperheatedSteamSource:  " + ex.Source + "Message: ") & ex.Message
                a_env.ShowMessage(strError, "An Exception occured in Function InitializeWizardSuperheatedSteam", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Forwards to InitializeWizard.InitializeHeatMeasurement with the arguments unchanged; the
        ''' Boolean reports only whether the call threw.
        ''' </summary>
        Public Shared Function InitializeWizardHeatMeasurement(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As Boolean
            Try
                InitializeWizard.InitializeHeatMeasurement(a_args, a_env)
                Return True
            Catch ex As Exception
                Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod.Name
                Dim strError As String = ("Error: InitializeWizardHeatMeasurementSource:  " + ex.Source + "Message: ") & ex.Message
                a_env.ShowMessage(strError, "An Exception occured in Function InitializeWizardHeatMeasurement", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Forwards to InitializeWizard.InitializeGasFluidMedium; True on normal return, False
        ''' after the error is shown.
        ''' </summary>
        Public Shared Function InitializeWizardGasFluidMedium(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As Boolean
            Try
                InitializeWizard.InitializeGasFluidMedium(a_args, a_env)
                Return True
            Catch ex As Exception
                Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod.Name
                Dim strError As String = ("Error: InitializeWizardGasSource:  " + ex.Source + "Message: ") & ex.Message
                a_env.ShowMessage(strError, "An Exception occured in Function InitializeWizardGas", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Forwards to InitializeWizard.InitializeGasTempSources. Its message text is the same as
        ''' the gas fluid medium wrapper's, so the caption alone does not tell these two apart;
        ''' ex.Source and ex.Message do.
        ''' </summary>
        Public Shared Function InitializeWizardGasTempSources(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As Boolean
            Try
                InitializeWizard.InitializeGasTempSources(a_args, a_env)
                Return True
            Catch ex As Exception
                Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod.Name
                Dim strError As String = ("Error: InitializeWizardGasSource:  " + ex.Source + "Message: ") & ex.Message
                a_env.ShowMessage(strError, "An Exception occured in Function InitializeWizardGas", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Forwards to InitializeWizard.InitializeFADFluidMedium; True on normal return, False
        ''' after the message.
        ''' </summary>
        Public Shared Function InitializeWizardFADFluidMedium(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As Boolean
            Try
                InitializeWizard.InitializeFADFluidMedium(a_args, a_env)
                Return True
            Catch ex As Exception
                Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod.Name
                Dim strError As String = ("Error: InitializeWizardFADSource:  " + ex.Source + "Message: ") & ex.Message
                a_env.ShowMessage(strError, "An Exception occured in Function InitializeWizardFAD", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Forwards to InitializeWizard.InitializeFADTempSources and shares its error text with the
        ''' FAD fluid medium wrapper.
        ''' </summary>
        Public Shared Function InitializeWizardFADTempSources(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As Boolean
            Try
                InitializeWizard.InitializeFADTempSources(a_args, a_env)
                Return True
            Catch ex As Exception
                Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod.Name
                Dim strError As String = ("Error: InitializeWizardFADSource:  " + ex.Source + "Message: ") & ex.Message
                a_env.ShowMessage(strError, "An Exception occured in Function InitializeWizardFAD", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Passes through the Boolean from ElectronicRevision.IsElectronicRevisionValid. An
        ''' exception also yields False, so a caller sees an invalid revision and a failed check as
        ''' the same result; only the message box shows which one happened.
        ''' </summary>
        Public Shared Function CheckElectronicRevision(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As Boolean
            Try
                Return ElectronicRevision.IsElectronicRevisionValid(a_args, a_env)
            Catch ex As Exception
                Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod.Name
                Dim strError As String = ("Error: Check Electronic RevisionSource:  " + ex.Source + "Message: ") & ex.Message
                a_env.ShowMessage(strError, "An Exception occured in Function CheckElectronicRevision", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Steps a counter held in a_args(0).IntValue and wraps it around. There is no Try block,
        ''' so an empty array or a missing first argument throws straight to the caller. The
        ''' function has no Return statement, so its Boolean result is the language default, False;
        ''' its effect is the changed argument.
        ''' </summary>
        Public Shared Function TriggerNE107_AsPostWrite(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As Boolean
            ' The new value is written into the argument object itself, so anyone holding that
            ' object sees it. Example: 0 becomes 1 and 41 becomes 42.
            a_args(0).IntValue = 1 + (a_args(0).IntValue)
            ' Wraps the counter so it stays in 1 to 99 when it starts in that range: 98 becomes
            ' 99, and 99 becomes 100, which is reset to 1 here. A negative start such as -5 only
            ' rises by one each call until it reaches that range.
            If (a_args(0).IntValue >= 100) Then
                a_args(0).IntValue = 1
            End If
        End Function

        ''' <summary>
        ''' Delegates the copy to SimpleHelpFunctions.CopyParameterValue; True if it returns, False
        ''' after showing the error if it throws.
        ''' </summary>
        Public Shared Function CopyParameterValue(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As Boolean
            Try
                SimpleHelpFunctions.CopyParameterValue(a_args, a_env)
                Return True
            Catch ex As Exception
                Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod.Name
                Dim strError As String = ("Error: Copy Parameter ValueSource:  " + ex.Source + "Message: ") & ex.Message
                a_env.ShowMessage(strError, "An Exception occured in Function CopyParameterValue", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Multi-value form of the copy, delegated to SimpleHelpFunctions.CopyParameterValueMulti
        ''' with the same True or False contract.
        ''' </summary>
        Public Shared Function CopyParameterValueMulti(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As Boolean
            Try
                SimpleHelpFunctions.CopyParameterValueMulti(a_args, a_env)
                Return True
            Catch ex As Exception
                Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod.Name
                Dim strError As String = ("Error: Copy Parameter Value MultiSource:  " + ex.Source + "Message: ") & ex.Message
                a_env.ShowMessage(strError, "An Exception occured in Function CopyParameterValueMulti", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The wrapper has the same name as the class it builds; after New only a type is valid, so
        ''' New ResetFunction constructs that class and does not call this method again.
        ''' </summary>
        Public Shared Function ResetFunction(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As PrivateFunctions.IExternGUIControl
            Try
                Return New ResetFunction(a_args, a_env)
            Catch ex As Exception
                Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod.Name
                Dim strError As String = ("Error: Optiswirl Reset FunctionSource:  " + ex.Source + "Message: ") & ex.Message
                a_env.ShowMessage(strError, "An Exception occured in Function Reset", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Builds the totalizer control of the same name; construction errors are shown and Nothing
        ''' is returned.
        ''' </summary>
        Public Shared Function TotalizerFunctions(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As PrivateFunctions.IExternGUIControl
            Try
                Return New TotalizerFunctions(a_args, a_env)
            Catch ex As Exception
                Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod.Name
                Dim strError As String = ("Error: Optiswirl Totalizer FunctionSource:  " + ex.Source + "Message: ") & ex.Message
                a_env.ShowMessage(strError, "An Exception occured in Function TotalizerFunctions", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Builds the buyable features control; if construction throws, the host receives Nothing
        ''' after the message box.
        ''' </summary>
        Public Shared Function BuyableFeaturesFunction(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As PrivateFunctions.IExternGUIControl
            Try
                Return New BuyableFeaturesFunction(a_args, a_env)
            Catch ex As Exception
                Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod.Name
                Dim strError As String = ("Error: Optiswirl Buyable FeaturesSource:  " + ex.Source + "Message: ") & ex.Message
                a_env.ShowMessage(strError, "An Exception occured in Function TotalizerFunctions", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Builds the user level login control from the host's arguments, or returns Nothing after
        ''' reporting the exception.
        ''' </summary>
        Public Shared Function UserLevelLoginFunction(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As PrivateFunctions.IExternGUIControl
            Try
                Return New UserLevelLoginFunction(a_args, a_env)
            Catch ex As Exception
                Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod.Name
                Dim strError As String = ("Error: Optiswirl Login FunctionSource:  " + ex.Source + "Message: ") & ex.Message
                a_env.ShowMessage(strError, "An Exception occured in Function UserLevelLogin", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Builds the password change control; Nothing after an exception.
        ''' </summary>
        Public Shared Function UserLevelChangePassword(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As PrivateFunctions.IExternGUIControl
            Try
                Return New UserLevelChangePassword(a_args, a_env)
            Catch ex As Exception
                Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod.Name
                Dim strError As String = ("Error: Optiswirl User-Level-Change-Password FunctionSource:  " + ex.Source + "Message: ") & ex.Message
                a_env.ShowMessage(strError, "An Exception occured in Function User-Level-Change-Password Function", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Builds the password reset control; Nothing after an exception.
        ''' </summary>
        Public Shared Function UserLevelResetPassword(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As PrivateFunctions.IExternGUIControl
            Try
                Return New UserLevelResetPassword(a_args, a_env)
            Catch ex As Exception
                Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod.Name
                Dim strError As String = ("Error: Optiswirl User-Level-Reset-Password FunctionSource:  " + ex.Source + "Message: ") & ex.Message
                a_env.ShowMessage(strError, "An Exception occured in Function User-Level-Reset-Password Function", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Builds the measured values control; construction errors become a message box and a
        ''' Nothing result.
        ''' </summary>
        Public Shared Function ShowMeasuredValues(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As PrivateFunctions.IExternGUIControl
            Try
                Return New ShowMeasuredValues(a_args, a_env)
            Catch ex As Exception
                Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod.Name
                Dim strError As String = ("Error: Optiswirl ShowMeasuredValuesSource:  " + ex.Source + "Message: ") & ex.Message
                a_env.ShowMessage(strError, "An Exception occured in Function ShowMeasuredValues", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                Return Nothing
            End Try
        End Function


        ''' <summary>
        ''' Returns CValidation.ParameterValidation's verdict directly. The catch block has no
        ''' Return, so after the message the function ends with the Boolean default, False, which
        ''' looks the same to the caller as a failed validation.
        ''' </summary>
        Public Shared Function ParameterValidation(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As Boolean
            Try
                Return CValidation.ParameterValidation(a_args, a_env)
            Catch ex As Exception
                Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod.Name
                Dim strError As String = ("Error: OptiswirlParameterValidationSource:  " + ex.Source + "Message: ") & ex.Message
                a_env.ShowMessage(strError, "An Exception occured in Function OptiswirlParameterValidation", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
            End Try
        End Function

        ''' <summary>
        ''' Returns the String produced by CValidation.ComboboxValidation, or Nothing after showing
        ''' the error, so callers must expect a null String as well as a real result.
        ''' </summary>
        Public Shared Function ComboboxValidation(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As String
            Try
                Return CValidation.ComboboxValidation(a_args, a_env)
            Catch ex As Exception
                Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod.Name
                Dim strError As String = ("Error: OptiswirlComboboxValidationSource:  " + ex.Source + "Message: ") & ex.Message
                a_env.ShowMessage(strError, "An Exception occured in Function OptiswirlComboboxValidation", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Builds the mixed gas fraction control; its error texts name a different function, so the
        ''' caption does not match this entry point.
        ''' </summary>
        Public Shared Function MixedGasFractionFunction(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As PrivateFunctions.IExternGUIControl
            Try
                Return New MixedGasFractionFunction(a_args, a_env)
            Catch ex As Exception
                Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod.Name
                Dim strError As String = ("Error: Optiswirl Loop MethodSource:  " + ex.Source + "Message: ") & ex.Message
                a_env.ShowMessage(strError, "An Exception occured in Function OptiswirlLoopMethode", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Entry point for sensor calibration; it constructs TwoPointCalibrateSensor, whose name
        ''' differs from the method's, and its error texts are those of the current output wrapper
        ''' below.
        ''' </summary>
        Public Shared Function TwoPointCalibrateSensorForService(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As PrivateFunctions.IExternGUIControl
            Try
                Return New TwoPointCalibrateSensor(a_args, a_env)
            Catch ex As Exception
                Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod.Name
                Dim strError As String = ("Error: Optiswirl Two Point Calibration Current Out For ServiceSource:  " + ex.Source + "Message: ") & ex.Message
                a_env.ShowMessage(strError, "An Exception occured in Function OptiswirlTwoPointCalibrateCurrentOutForService", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Builds the two-point current output calibration control, or shows the error and returns
        ''' Nothing.
        ''' </summary>
        Public Shared Function TwoPointCalibrateCurrentOutForService(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As PrivateFunctions.IExternGUIControl
            Try
                Return New TwoPointCalibrateCurrentOutForService(a_args, a_env)
            Catch ex As Exception
                Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod.Name
                Dim strError As String = ("Error: Optiswirl Two Point Calibration Current Out For ServiceSource:  " + ex.Source + "Message: ") & ex.Message
                a_env.ShowMessage(strError, "An Exception occured in Function OptiswirlTwoPointCalibrateCurrentOutForService", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Builds the two-point current input calibration control with the same error handling.
        ''' </summary>
        Public Shared Function TwoPointCalibrateCurrentInForService(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As PrivateFunctions.IExternGUIControl
            Try
                Return New TwoPointCalibrateCurrentInForService(a_args, a_env)
            Catch ex As Exception
                Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod.Name
                Dim strError As String = ("Error: Optiswirl Two Point Calibration Current In For ServiceSource:  " + ex.Source + "Message: ") & ex.Message
                a_env.ShowMessage(strError, "An Exception occured in Function OptiswirlTwoPointCalibrateCurrentInForService", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Builds the CatchDeviceVariable control of the same name; Nothing after an exception.
        ''' </summary>
        Public Shared Function CatchDeviceVariable(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As PrivateFunctions.IExternGUIControl
            Try
                Return New CatchDeviceVariable(a_args, a_env)
            Catch ex As Exception
                Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod.Name
                Dim strError As String = ("Error: Optiswirl Catch Device VariableSource:  " + ex.Source + "Message: ") & ex.Message
                a_env.ShowMessage(strError, "An Exception occured in Function CatchDeviceVariable", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Passes through CheckManufacturerAndDeviceID.CheckManufacturerID's Boolean; an exception
        ''' also gives False, after the message.
        ''' </summary>
        Public Shared Function CheckManufacturerID(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As Boolean
            Try
                Return CheckManufacturerAndDeviceID.CheckManufacturerID(a_args, a_env)
            Catch ex As Exception
                Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod.Name
                Dim strError As String = ("Error: Check Manufacturer IDSource:  " + ex.Source + "Message: ") & ex.Message
                a_env.ShowMessage(strError, "An Exception occured in Function CheckManufacturerID", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Passes through CheckManufacturerAndDeviceID.CheckDeviceTypeID's Boolean; an exception
        ''' gives False.
        ''' </summary>
        Public Shared Function CheckDeviceTypeID(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As Boolean
            Try
                Return CheckManufacturerAndDeviceID.CheckDeviceTypeID(a_args, a_env)
            Catch ex As Exception
                Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod.Name
                Dim strError As String = ("Error: Check Device Type IDSource:  " + ex.Source + "Message: ") & ex.Message
                a_env.ShowMessage(strError, "An Exception occured in Function CheckDeviceTypeID", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Builds the LockDevice control; construction errors are shown and Nothing is returned.
        ''' </summary>
        Public Shared Function LockDevice(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As PrivateFunctions.IExternGUIControl
            Try
                Return New LockDevice(a_args, a_env)
            Catch ex As Exception
                Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod.Name
                Dim strError As String = ("Error: Lock DeviceSource:  " + ex.Source + "Message: ") & ex.Message
                a_env.ShowMessage(strError, "An Exception occured in Function LockDevice", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Builds the ClusterChecks control; Nothing after an exception.
        ''' </summary>
        Public Shared Function ClusterChecks(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As PrivateFunctions.IExternGUIControl
            Try
                Return New ClusterChecks(a_args, a_env)
            Catch ex As Exception
                Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod.Name
                Dim strError As String = ("Error: Cluster ChecksSource:  " + ex.Source + "Message: ") & ex.Message
                a_env.ShowMessage(strError, "An Exception occured in Function ClusterChecks", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Returns RangeConversion.DoRangeConversion's String, or Nothing if it throws. The error
        ''' text is copied from the cluster checks wrapper, so a failure here is captioned as
        ''' ClusterChecks.
        ''' </summary>
        Public Shared Function DoRangeConversion(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As String
            Try
                Return RangeConversion.DoRangeConversion(a_args, a_env)
            Catch ex As Exception
                Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod.Name
                Dim strError As String = ("Error: Cluster ChecksSource:  " + ex.Source + "Message: ") & ex.Message
                a_env.ShowMessage(strError, "An Exception occured in Function ClusterChecks", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Builds a status output simulation: one entry of the host's arguments is handed to the
        ''' status control, and that control plus the full array and environment go to
        ''' CIOSimulation, which is what the host gets back.
        ''' </summary>
        Public Shared Function StatusOutputSimulation(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As PrivateFunctions.IExternGUIControl
            Try
                ' Dim pArgs(0) declares an upper bound of 0, giving a one-element array for the
                ' single value the status control receives.
                Dim pArgs(0) As PrivateFunctions.IFunctionArgument

                ' Wraps a_args(9) in a new CMyFunctionArguments instead of passing the host's
                ' array, so the control sees a one-element array whose entry is built from that
                ' argument. If a_args has fewer than 10 entries, the index throws and the catch
                ' block below handles it.
                pArgs(0) = New CMyFunctionArguments(a_args(PARAM_OUTPUT_LEVEL))

                ' The inner control is built first, so a failure in its constructor or in
                ' CIOSimulation's ends in the same catch block and yields Nothing.
                Return New CIOSimulation(a_args, a_env, New CSimulationStatusOutputCtrl(pArgs))

            Catch ex As Exception

                ' Caption text built through reflection: "Exception occured in" followed by the
                ' declaring type's full name, a dot and the method name, which here is
                ' StatusOutputSimulation.
                Dim pStrPostFix As String = CStr("Exception occured in " & System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod.Name)
                ' Body text on separate lines: the executing assembly's full name, the type and
                ' method, then the exception's Source and Message, giving more detail than the
                ' one-line texts used by the other wrappers.
                Dim pStrPreFix As String = CStr("Exception occured in " & vbNewLine & "Assembly: " & System.Reflection.Assembly.GetExecutingAssembly().ToString() & _
                         vbNewLine & "Function: " & System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & _
                         vbNewLine & "Exception Source: " & ex.Source & vbNewLine & "Exception Message: " & ex.Message)

                ' The body is passed as the message and the short form as the caption, in the same
                ' order as every other ShowMessage call here.
                a_env.ShowMessage(pStrPreFix, pStrPostFix, MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)

                Return Nothing

            End Try

        End Function

#If SIMULATION Then
        ''' <summary>
        ''' Compiled only while the SIMULATION constant is nonzero; it is set to 1 at the top of the
        ''' file, so this method and the pulse simulation are included. Otherwise it follows the
        ''' status simulation exactly, but with the frequency control.
        ''' </summary>
        Public Shared Function FrequencyOutputSimulation(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As PrivateFunctions.IExternGUIControl
            Try

                ' One-element array, since the frequency control receives one value.
                Dim pArgs(0) As PrivateFunctions.IFunctionArgument

                ' Reads a_args(9) through PARAM_FREQUENCY_VALUE, the same position the status
                ' simulation uses.
                pArgs(0) = New CMyFunctionArguments(a_args(PARAM_FREQUENCY_VALUE))

                ' CIOSimulation gets the full host array as well as the wrapped control, so both
                ' the single extracted value and every original argument are available to it.
                Return New CIOSimulation(a_args, a_env, New CSimulationFrequencyOutputCtrl(pArgs))

            Catch ex As Exception

                ' Same reflection-built caption as the status simulation; the method name part
                ' comes out as FrequencyOutputSimulation.
                Dim pStrPostFix As String = CStr("Exception occured in " & System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod.Name)
                ' Same multi-line body: assembly, type and method, then exception source and
                ' message.
                Dim pStrPreFix As String = CStr("Exception occured in " & vbNewLine & "Assembly: " & System.Reflection.Assembly.GetExecutingAssembly().ToString() & _
                         vbNewLine & "Function: " & System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & _
                         vbNewLine & "Exception Source: " & ex.Source & vbNewLine & "Exception Message: " & ex.Message)

                a_env.ShowMessage(pStrPreFix, pStrPostFix, MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)

                ' Nothing tells the host that no simulation control was created.
                Return Nothing

            End Try
        End Function

        ''' <summary>
        ''' Builds a pulse output simulation; like the frequency version it exists only while
        ''' SIMULATION is nonzero, and it passes two values to its control.
        ''' </summary>
        Public Shared Function PulseOutputSimulation(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) As PrivateFunctions.IExternGUIControl
            Try

                ' Dim pArgs(1) gives two elements, indexes 0 and 1.
                Dim pArgs(1) As PrivateFunctions.IFunctionArgument

                ' Position 0 holds the number of pulses from a_args(9). The pulse control reads by
                ' position, so this order must match what CSimulationPulseOutputCtrl expects.
                pArgs(0) = New CMyFunctionArguments(a_args(PARAM_NUMBER_OF_PULSES))
                ' Position 1 holds the test time from a_args(10); a_args must have at least 11
                ' entries, or this line throws into the catch block.
                pArgs(1) = New CMyFunctionArguments(a_args(PARAM_PULSE_TEST_TIME))

                ' Pairs the two-value pulse control with the full host arguments and environment
                ' in a CIOSimulation, which becomes the result.
                Return New CIOSimulation(a_args, a_env, New CSimulationPulseOutputCtrl(pArgs))

            Catch ex As Exception

                ' Reflection-built caption naming the declaring type and PulseOutputSimulation.
                Dim pStrPostFix As String = CStr("Exception occured in " & System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod.Name)
                Dim pStrPreFix As String = CStr("Exception occured in " & vbNewLine & "Assembly: " & System.Reflection.Assembly.GetExecutingAssembly().ToString() & _
                         vbNewLine & "Function: " & System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & _
                         vbNewLine & "Exception Source: " & ex.Source & vbNewLine & "Exception Message: " & ex.Message)

                ' Shows the detailed body under the short caption; afterwards the host gets
                ' Nothing, as with the other simulations.
                a_env.ShowMessage(pStrPreFix, pStrPostFix, MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)

                Return Nothing

            End Try

        End Function

#End If

    End Class
End Namespace
