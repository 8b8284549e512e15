using System;
using System.Linq;
using System.Collections;
using System.Windows.Forms;

using IKS.DTM.PrivateFunctions;

using NE107StatusHandling;
using NE107Communication;

namespace NE107Controls
{
    /// <summary>
    /// Extends the NE107MappingControl for handling the PROFIBUS profile
    /// There are big differences how to read and write the status maps to and from the profibus DD.
    /// Therefore we have our own implementation for this profile
    /// </summary>
    public class NE107MappingControlProfibus : NE107MappingControl
    {
        protected int PIDX_STATUSMODE            = 0;
        protected int PIDX_MAPPING_CLASSIC       = 1;
        protected int PIDX_MAPPING_CONDENSED     = 2;
        protected int PIDX_STATUS_FILTER         = 3;

        public NE107MappingControlProfibus(IFunctionArgument[] a_args, IAppEnvironment a_env)
            : base(a_args, a_env, false, true, false)
        {
        }

        private string GetDiagStatusLink()
        {
            bool classic = (FunctionArguments[PIDX_STATUSMODE].IntValue == 0);
            string link = classic ? FunctionArguments[PIDX_MAPPING_CLASSIC].Value : FunctionArguments[PIDX_MAPPING_CONDENSED].Value;
            return link;
        }


        protected override void UpdateMappingToControl()
        {
            // read mapping
            string link = GetDiagStatusLink();
            string statusGDC = ConversionProfibus.ConvertMapping2GDC(link);
            m_statusInfo.SetMapping(statusGDC, true);

            // read filter for each status source
            string statusSourceFilterProfibus = FunctionArguments[PIDX_STATUS_FILTER].Value;
            ArrayList eventGroups = m_statusInfo.GetEventGroups(false);
            foreach (NE107Info.EventGroup eGroup in eventGroups)
            {
                if (eGroup != null)
                {
                    ulong groupid = eGroup.ID;
                    string groupmask = ConversionProfibus.ExtractGDCGroupStatusFromCompleteStatus(statusSourceFilterProfibus, groupid);

                    m_statusInfo.SetGroupMask(groupid, groupmask);
                }
            }
        }

        protected override void UpdateMappingFromControl()
        {
            // write mapping
            string link = ConversionProfibus.ConvertGDCMapping2Profibus( m_statusInfo.GetMapping(), GetDiagStatusLink() );
            FunctionArguments[PIDX_MAPPING_CLASSIC].Value = link;
            FunctionArguments[PIDX_MAPPING_CONDENSED].Value = link;

            // update the profibus diag status string according to the group masks defined by the user
            // we need to remove all undefined bits in the profibus status mask:
            string statusSourceFilterProfibus = FunctionArguments[PIDX_STATUS_FILTER].Value;
            ArrayList eventGroups = m_statusInfo.GetEventGroups(false);
            foreach (NE107Info.EventGroup eGroup in eventGroups)
            {
                if (eGroup != null)
                {
                    ulong groupid = eGroup.ID;
                    string groupmaskGDC = ConversionProfibus.ExtractGDCGroupStatusFromCompleteStatus(statusSourceFilterProfibus, groupid);
                    groupmaskGDC = m_statusInfo.UpdateGroupMask(groupid, groupmaskGDC);
                    statusSourceFilterProfibus = ConversionProfibus.ModifyGDCGroupStatusInCompleteStatus(statusSourceFilterProfibus, groupid, groupmaskGDC);
                }
            }
            FunctionArguments[PIDX_STATUS_FILTER].Value = statusSourceFilterProfibus.ToUpper();
        }
    }
}
