using System;
using IKS.DTM.PrivateFunctions;

namespace NE107Controls
{
    public class NE107MappingControlProfibus2W : NE107MappingControl
    {
        /// <summary>
        /// argument indexes
        /// </summary>
        protected int PIDX_STATUS_FILTER = 1;    
        
        public NE107MappingControlProfibus2W(IFunctionArgument[] a_args, IAppEnvironment a_env) :
            base(a_args, a_env, false, true, false)
        {
            // mapping
            PIDX_MAPPING = 0;
        }

        /// <summary>
        /// Gets the diag status link filter from device function arg
        /// </summary>
        /// <returns></returns>
        private string GetDiagStatusLink()
        {
            string statusLink = this.FunctionArguments[PIDX_MAPPING].Value;

            return statusLink;
        }

        /// <summary>
        /// update the mapping from profibus
        /// </summary>
        protected override void UpdateMappingToControl()
        {
            // get the current gdc status link info
            string statusLink = this.GetDiagStatusLink();  

            // convert to gdc mapping
            string icMapping = NE107Communication.ConversionProfibus2W.ConvertMapping2GDC(statusLink);

            // update the mapping
            m_statusInfo.SetMapping(icMapping, true);

            // get the filter from profibus
            string statusFilter = this.FunctionArguments[PIDX_STATUS_FILTER].Value;

            // loop through all group masks
            System.Collections.ArrayList groups = m_statusInfo.GetEventGroups(false);

            // group id
            ulong id;

            // group mask
            string mask;

            foreach (NE107Info.EventGroup group in groups)
            {
                if(group != null)
                {
                    id = group.ID;
                    mask = NE107Communication.ConversionProfibus2W.ExtractGDCGroupStatusFromCompleteStatus(statusFilter, id);
                    m_statusInfo.SetGroupMask(id, mask);
                }
            }
        }

        /// <summary>
        /// update mapping settings to profibus
        /// </summary>
        protected override void UpdateMappingFromControl()
        {
            // get the current gdc mapping info
            string icMapping = m_statusInfo.GetMapping();

            // convert to profibus 2W mapping
            string statusLink = NE107Communication.ConversionProfibus2W.ConvertGDCMapping2Profibus(icMapping);
            
            // set the argument to profibus
            this.FunctionArguments[PIDX_MAPPING].Value = statusLink;

            // get the current filter from profibus
            string statusFilter = this.FunctionArguments[PIDX_STATUS_FILTER].Value;
            
            // loop through all group masks
            System.Collections.ArrayList groups = m_statusInfo.GetEventGroups(false);

            // group id
            ulong id;

            // group mask
            string mask;

            foreach(NE107Info.EventGroup group in groups)
            {
                if (group != null)
                {
            	    id = group.ID;
            	    mask = NE107Communication.ConversionProfibus2W.ExtractGDCGroupStatusFromCompleteStatus(statusFilter, id);
            	    mask = m_statusInfo.UpdateGroupMask(id, mask);
            	    statusFilter = NE107Communication.ConversionProfibus2W.ModifyGDCGroupStatusInCompleteStatus(statusFilter, id, mask);
                }
            }
            
            // set the agument
            this.FunctionArguments[PIDX_STATUS_FILTER].Value = statusFilter.ToUpper();
        }
    }
}
