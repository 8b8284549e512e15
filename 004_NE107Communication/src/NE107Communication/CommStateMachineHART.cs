/*
 * Uses the base layout and read sequence. The device mapping string is converted from HART nibble
 * coding to GDC format before it is applied, while group status strings pass through unchanged.
 */
using IKS.DTM.PrivateFunctions;

namespace NE107Communication
{
    public class CommStateMachineHART : CommStateMachine
    {
        public override void Initialize(ICommControl a_commControl, IFunctionArgument[] a_args, 
            IAppEnvironment a_env, bool a_readMeasurementValue)
        {
            base.Initialize(a_commControl, a_args, a_env, a_readMeasurementValue);
        }

        protected override string ConvertMappingToGDC(string mappingFromDevice)
        {
            return ConversionHART.ConvertMappingHART2GDC(mappingFromDevice);
        }

        protected override string ConvertStatusToGDC(string statusFromDevice)
        {
            return statusFromDevice;
        }
    }
}
