/*
 * Turns numeric device status read from HART, PROFIBUS and Foundation Fieldbus devices into one
 * shared set of NE 107 diagnosis codes, and builds the status, mapping and identification controls
 * for each protocol. Each control factory creates a protocol-specific communication state machine
 * where the control needs one and passes it with the host's arguments and environment into a
 * shared control class. Any exception is shown through ShowExceptionMessage and the factory
 * returns null or false instead of rethrowing. The PW_DeviceState functions read raw status from
 * the leading arguments and write the mapped PW_ code into a later argument.
 */
namespace Methods
{
	using IKS.DTM.PrivateFunctions;
	using System.Windows.Forms;
	using System.Reflection;
	using System;
	using NE107Controls;
	using NE107Communication;

	public class CNE107Methods
    {
		/// <summary>
		/// PW_ codes are the common diagnosis values written back by the PW_DeviceState functions;
		/// every protocol mapping below ends in one of them.
		/// </summary>
		const int PW_DIAG_ACTIVE = 0;
        const int PW_MAINTENANCE_REQUIRED = 1;
        const int PW_FAILURE = 3;
        const int PW_OUT_OF_SPEC = 4;
		const int PW_CHECK_FUNCTION = 7;
		const int PW_DIAG_PASSIVE = 0xFE;
        const int PW_NOT_SUPPORTED = 0xFF;

		/// <summary>
		/// HART status values: besides exact matches, the HART mapping tests 1, 8, 16 and 32 as
		/// single bits of a combined value.
		/// </summary>
		const int HART_NO_ERROR = 0;
		const int HART_MAINTENANCE_REQUIRED = 1;
		const int HART_FAILURE = 8;
		const int HART_OUT_OF_SPEC = 16;
		const int HART_FUNCTION_CHECK = 32;

		/// <summary>
		/// PROFIBUS status bit masks, tested with bitwise AND against a 64-bit value parsed from
		/// the argument string.
		/// </summary>
		const int PB_DEVICE_FAILURE = 65536;
		const int PB_FUNCTION_CHECK = 262144;
		const int PB_OUT_OF_SPEC = 524288;
		const int PB_MAINTENANCE = 8192;
		const int PB_MAINTENANCE_DEMANDED = 131072;


		/// <summary>
		/// A control built with the CommStateMachineGDC state machine; the protocol variants below
		/// differ only in the state machine they create.
		/// </summary>
		public static IExternGUIControl StatusControl ( IFunctionArgument[] a_args , IAppEnvironment a_env )
		{
			try
			{
				ICommStateMachine commStateMachine = new CommStateMachineGDC();
				return new NE107StatusControl(commStateMachine, a_args, a_env);
			}
			catch ( Exception ex )
			{
				ShowExceptionMessage(ex, MethodBase.GetCurrentMethod(), a_env);
				return null;
			}
		}

		public static IExternGUIControl StatusControlHART ( IFunctionArgument[] a_args , IAppEnvironment a_env )
		{
			try
			{
				ICommStateMachine commStateMachine = new CommStateMachineHART();
				return new NE107StatusControl(commStateMachine, a_args, a_env);
			}
			catch ( Exception ex )
			{
				ShowExceptionMessage(ex, MethodBase.GetCurrentMethod(), a_env);
				return null;
			}
		}

		public static IExternGUIControl StatusControlProfibus ( IFunctionArgument[] a_args , IAppEnvironment a_env )
		{
			try
			{
				ICommStateMachine commStateMachine = new CommStateMachineProfibus();
				return new NE107StatusControl(commStateMachine, a_args, a_env);
			}
			catch ( Exception ex )
			{
				ShowExceptionMessage(ex, MethodBase.GetCurrentMethod(), a_env);
				return null;
			}
		}

		public static IExternGUIControl StatusControlProfibus2W ( IFunctionArgument[] a_args , IAppEnvironment a_env )
		{
			try
			{
				ICommStateMachine commStateMachine = new CommStateMachineProfibus2W();
				return new NE107StatusControl(commStateMachine, a_args, a_env);
			}
			catch ( Exception ex )
			{
				ShowExceptionMessage(ex, MethodBase.GetCurrentMethod(), a_env);
				return null;
			}
		}

		public static IExternGUIControl StatusControlFF ( IFunctionArgument[] a_args , IAppEnvironment a_env )
		{
			try
			{
				ICommStateMachine commStateMachine = new CommStateMachineFF();
				return new NE107StatusControl(commStateMachine, a_args, a_env);
			}
			catch ( Exception ex )
			{
				ShowExceptionMessage(ex, MethodBase.GetCurrentMethod(), a_env);
				return null;
			}
		}

		public static IExternGUIControl MappingControl ( IFunctionArgument[] a_args , IAppEnvironment a_env )
		{
			try
			{
				return new NE107MappingControl(a_args, a_env, false, false, false);
			}
			catch ( Exception ex )
			{
				ShowExceptionMessage(ex, MethodBase.GetCurrentMethod(), a_env);
				return null;
			}
		}

		public static IExternGUIControl MappingControlHART ( IFunctionArgument[] a_args , IAppEnvironment a_env )
		{
			try
			{
				return new NE107MappingControlHART(a_args, a_env);
			}
			catch ( Exception ex )
			{
				ShowExceptionMessage(ex, MethodBase.GetCurrentMethod(), a_env);
				return null;
			}
		}

		public static IExternGUIControl MappingControlProfibus ( IFunctionArgument[] a_args , IAppEnvironment a_env )
		{
			try
			{
				return new NE107MappingControlProfibus(a_args, a_env);
			}
			catch ( Exception ex )
			{
				ShowExceptionMessage(ex, MethodBase.GetCurrentMethod(), a_env);
				return null;
			}
		}
		
		public static IExternGUIControl MappingControlProfibus2W ( IFunctionArgument[] a_args , IAppEnvironment a_env )
		{
			try
			{
				return new NE107MappingControlProfibus2W(a_args, a_env);
			}
			catch ( Exception ex )
			{
				ShowExceptionMessage(ex, MethodBase.GetCurrentMethod(), a_env);
				return null;
			}
		}

		public static IExternGUIControl MappingControlFF ( IFunctionArgument[] a_args , IAppEnvironment a_env )
		{
			try
			{
				return new NE107MappingControlFF(a_args, a_env);
			}
			catch ( Exception ex )
			{
				ShowExceptionMessage(ex, MethodBase.GetCurrentMethod(), a_env);
				return null;
			}
		}

		public static IExternGUIControl IdentAreaControl ( IFunctionArgument[] a_args , IAppEnvironment a_env )
		{
			try
			{
				ICommStateMachine commStateMachine = new CommStateMachineGDC();
				return new NE107IdentAreaControl(commStateMachine, a_args, a_env);
			}
			catch ( Exception ex )
			{
				ShowExceptionMessage(ex, MethodBase.GetCurrentMethod(), a_env);
				return null;
			}
		}

		public static IExternGUIControl IdentAreaControlHART ( IFunctionArgument[] a_args , IAppEnvironment a_env )
		{
			try
			{
				ICommStateMachine commStateMachine = new CommStateMachineHART();
				return new NE107IdentAreaControl(commStateMachine, a_args, a_env);
			}
			catch ( Exception ex )
			{
				ShowExceptionMessage(ex, MethodBase.GetCurrentMethod(), a_env);
				return null;
			}
		}

		public static IExternGUIControl IdentAreaControlProfibus ( IFunctionArgument[] a_args , IAppEnvironment a_env )
		{
			try
			{
				ICommStateMachine commStateMachine = new CommStateMachineProfibus();
				return new NE107IdentAreaControl(commStateMachine, a_args, a_env);
			}
			catch ( Exception ex )
			{
				ShowExceptionMessage(ex, MethodBase.GetCurrentMethod(), a_env);
				return null;
			}
		}

		public static IExternGUIControl IdentAreaControlProfibus2W ( IFunctionArgument[] a_args , IAppEnvironment a_env )
		{
			try
			{
				ICommStateMachine commStateMachine = new CommStateMachineProfibus2W();
				return new NE107IdentAreaControl(commStateMachine, a_args, a_env);
			}
			catch ( Exception ex )
			{
				ShowExceptionMessage(ex, MethodBase.GetCurrentMethod(), a_env);
				return null;
			}
		}

		public static IExternGUIControl IdentAreaControlFF ( IFunctionArgument[] a_args , IAppEnvironment a_env )
		{
			try
			{
				ICommStateMachine commStateMachine = new CommStateMachineFF();
				return new NE107IdentAreaControl(commStateMachine, a_args, a_env);
			}
			catch ( Exception ex )
			{
				ShowExceptionMessage(ex, MethodBase.GetCurrentMethod(), a_env);
				return null;
			}
		}

		/// <summary>
		/// Sets the first argument to 1; UnblockCyclicUpdate writes 0 to the same argument, so the
		/// two must be called as a pair. The result is false only if the write throws, for example
		/// on an empty argument array.
		/// </summary>
		public static bool BlockCyclicUpdate ( IFunctionArgument[] a_args , IAppEnvironment a_env )
		{
			try
			{
				a_args[0].IntValue = 1;
				return true;
			}
			catch ( Exception ex )
			{
				ShowExceptionMessage(ex, MethodBase.GetCurrentMethod(), a_env);
				return false;
			}
		}

		public static bool UnblockCyclicUpdate ( IFunctionArgument[] a_args , IAppEnvironment a_env )
		{
			try
			{
				a_args[0].IntValue = 0;
				return true;
			}
			catch ( Exception ex )
			{
				ShowExceptionMessage(ex, MethodBase.GetCurrentMethod(), a_env);
				return false;
			}
		}

		/// <summary>
		/// Passes a null environment, so the message goes straight to MessageBox.Show.
		/// </summary>
		public static void ShowExceptionMessage ( Exception a_ex , MethodBase a_methodBase )
		{
			ShowExceptionMessage(a_ex, a_methodBase, null);
		}

		/// <summary>
		/// Caption names the reflected type and method; the text adds the executing assembly,
		/// exception source and message on separate lines.
		/// </summary>
		public static void ShowExceptionMessage ( Exception a_ex , MethodBase a_methodBase , IAppEnvironment a_env )
		{
			string caption = "Exception occured in " + a_methodBase.ReflectedType.ToString() + "." + a_methodBase.Name;
			string text =
				"Exception occured in " +
				System.Environment.NewLine +
				"Assembly: "+Assembly.GetExecutingAssembly().ToString() +
				System.Environment.NewLine +
				"Function: " +
				a_methodBase.ReflectedType.ToString() + "." + a_methodBase.Name +
				System.Environment.NewLine +
				"Exception Source: " +
				a_ex.Source +
				System.Environment.NewLine +
				"Exception Message: " +
				a_ex.Message;

			// With a host environment the message is routed through its ShowMessage; otherwise a
			// plain Windows Forms message box is used.
			if ( null != a_env )
				a_env.ShowMessage(text, caption, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
			else
				MessageBox.Show(text, caption, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
		}

		public static void ShowError ( string a_error )
		{
			MessageBox.Show(a_error , "Error" , MessageBoxButtons.OK , MessageBoxIcon.Error);
		}

		// function to map HART device states to generic DIAG_STATE
		public static bool PW_DeviceStateHART ( IFunctionArgument[] a_args , IAppEnvironment a_env )
		{
			// Unlike the factories, this has no try/catch, so an empty argument array or other
			// failure propagates to the caller.
			int deviceState = a_args[0].IntValue;
			switch ( deviceState )
			{
				// Exact single values map directly; any other combination falls through to the bit
				// tests in default.
				case HART_NO_ERROR:
					a_args[1].IntValue = PW_DIAG_ACTIVE;
					return true;
				case HART_MAINTENANCE_REQUIRED:
					a_args[1].IntValue = PW_MAINTENANCE_REQUIRED;
					return true;
				case HART_FAILURE:
					a_args[1].IntValue = PW_FAILURE;
					return true;
				case HART_OUT_OF_SPEC:
					a_args[1].IntValue = PW_OUT_OF_SPEC;
					return true;
				case HART_FUNCTION_CHECK:
					a_args[1].IntValue = PW_CHECK_FUNCTION;
					return true;
				default:
					// Bits are tested by severity: failure, then function check, then out of spec,
					// then maintenance. For example 24 (8|16) yields PW_FAILURE and 33 (32|1)
					// yields PW_CHECK_FUNCTION; a value with none of these bits, such as 2, yields
					// PW_DIAG_ACTIVE.
					if ( ( deviceState & HART_FAILURE ) == HART_FAILURE )
						a_args[1].IntValue = PW_FAILURE;
					else if ( ( deviceState & HART_FUNCTION_CHECK ) == HART_FUNCTION_CHECK )
						a_args[1].IntValue = PW_CHECK_FUNCTION;
					else if ( ( deviceState & HART_OUT_OF_SPEC ) == HART_OUT_OF_SPEC )
						a_args[1].IntValue = PW_OUT_OF_SPEC;
					else if ( ( deviceState & HART_MAINTENANCE_REQUIRED ) == HART_MAINTENANCE_REQUIRED )
						a_args[1].IntValue = PW_MAINTENANCE_REQUIRED;
					else
						a_args[1].IntValue = PW_DIAG_ACTIVE;
					break;
			}

			return true;
		}

		public static bool PW_DeviceStateProfibus ( IFunctionArgument[] a_args , IAppEnvironment a_env )
		{
			// The second argument is a decimal string parsed before the support check, so it must
			// parse even when the first argument is 0.
			long deviceState = long.Parse(a_args[1].Value);
			// device type does not support device state
			if ( a_args[0].IntValue == 0 )
			{
				a_args[2].IntValue = PW_NOT_SUPPORTED;
				return true;
			}

			// mapping according pdm_pa_profile_ed07_0800ens
			if ( ( deviceState & PB_DEVICE_FAILURE ) == PB_DEVICE_FAILURE )
			{
				a_args[2].IntValue = PW_FAILURE;
				return true;
			}

			if ( ( deviceState & PB_FUNCTION_CHECK ) == PB_FUNCTION_CHECK )
			{
				a_args[2].IntValue = PW_CHECK_FUNCTION;
				return true;
			}

			if ( ( deviceState & PB_OUT_OF_SPEC ) == PB_OUT_OF_SPEC )
			{
				a_args[2].IntValue = PW_OUT_OF_SPEC;
				return true;
			}

			// Either maintenance bit alone is enough for PW_MAINTENANCE_REQUIRED; with no tested
			// bit set the result is PW_DIAG_ACTIVE.
			if ( ( deviceState & PB_MAINTENANCE ) == PB_MAINTENANCE ||
				( deviceState & PB_MAINTENANCE_DEMANDED ) == PB_MAINTENANCE_DEMANDED )
			{
				a_args[2].IntValue = PW_MAINTENANCE_REQUIRED;
				return true;
			}

			a_args[2].IntValue = PW_DIAG_ACTIVE;
			return true;
		}

		public static bool PW_DeviceStateFF ( IFunctionArgument[] a_args , IAppEnvironment a_env )
		{
			// A first argument equal to 128 gives PW_DIAG_PASSIVE and skips all four counters;
			// otherwise arguments 1 to 4 are checked in severity order and any positive value
			// decides the result in argument 5.
			if ( a_args[0].DoubleValue == 128 )
			{
				a_args[5].IntValue = PW_DIAG_PASSIVE;
				return true;
			}

			if ( a_args[1].DoubleValue > 0 )
			{
				a_args[5].IntValue = PW_FAILURE;
				return true;
			}

			if ( a_args[2].DoubleValue > 0 )
			{
				a_args[5].IntValue = PW_CHECK_FUNCTION;
				return true;
			}

			if ( a_args[3].DoubleValue > 0 )
			{
				a_args[5].IntValue = PW_OUT_OF_SPEC;
				return true;
			}

			if ( a_args[4].DoubleValue > 0 )
			{
				a_args[5].IntValue = PW_MAINTENANCE_REQUIRED;
				return true;
			}

			a_args[5].IntValue = PW_DIAG_ACTIVE;
			return true;

		}
    }
}
