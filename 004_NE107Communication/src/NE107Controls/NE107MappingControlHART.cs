using System.Linq;
using System.Windows.Forms;

using IKS.DTM.PrivateFunctions;

using NE107StatusHandling;
using NE107Communication;

namespace NE107Controls
{
    /// <summary>
    /// Extends the NE107MappingControl for handling the HART profile
    /// There are small differences how to read and write the status maps to and from the HART DD.
    /// We overwrite the virtual functions for updating the maps.
    /// </summary>
    public class NE107MappingControlHART : NE107MappingControl
    {
        public NE107MappingControlHART(IFunctionArgument[] a_args, IAppEnvironment a_env)
            : base(a_args, a_env, false, false, false)
        {
        }

        protected override void UpdateMappingToControl()
        {
            string mapping = ConversionHART.ConvertMappingHART2GDC(FunctionArguments[PIDX_MAPPING].Value);
            m_statusInfo.SetMapping(mapping, true);
        }

        protected override void UpdateMappingFromControl()
        {
            string mapping = m_statusInfo.GetMapping();
            FunctionArguments[PIDX_MAPPING].Value = ConversionHART.ConvertMappingGDC2HART( mapping );
        }
    }
}
