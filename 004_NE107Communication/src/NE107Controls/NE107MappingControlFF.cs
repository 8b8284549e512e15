/*
 * Bridges an FF device's status configuration and the shared NE107 status model held in
 * m_statusInfo. UpdateMappingToControl parses four category maps and the per-group masks from
 * decimal strings in FunctionArguments, converts them to the GDC form through ConversionFF and
 * stores them in the model. UpdateMappingFromControl does the reverse and writes decimal strings
 * back to the same argument slots. The event groups must already be loaded in m_statusInfo, since
 * both directions find mask slots by group ID.
 */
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
    /// Extends the NE107MappingControl for handling the FF profile
    /// Thereare some differences how to read and write the status maps to and from the FF DD.
    /// We overwrite the virtual functions for updating the maps.
    /// </summary>
    public class NE107MappingControlFF : NE107MappingControl
    {
        /// <summary>
        /// Slots 0 to 3 hold one map per NE107 category, and the group masks follow from slot 4.
        /// </summary>
        protected int PIDX_MAPPING_FAILURE       = 0;
        protected int PIDX_MAPPING_OFFSPEC       = 1;
        protected int PIDX_MAPPING_MAINTENANCE   = 2;
        protected int PIDX_MAPPING_CHECKFUNC     = 3;
        /// <summary>
        /// Group ID n uses slot 4 + n - 1, so group 1 uses slot 4 and group 31 uses slot 34.
        /// </summary>
        protected int PIDX_MASKS_STARTINDEX_1    = 4;

        public NE107MappingControlFF(IFunctionArgument[] a_args, IAppEnvironment a_env)
            : base(a_args, a_env, true, true, true)
        {
        }

        protected override void UpdateMappingToControl()
        {
            // Each value is parsed as a decimal number, and text that is not digits makes
            // Convert.ToUInt64 throw.
            uint statusFailure = (uint)Convert.ToUInt64(FunctionArguments[PIDX_MAPPING_FAILURE].Value,10);
            uint statusOffspec = (uint)Convert.ToUInt64(FunctionArguments[PIDX_MAPPING_OFFSPEC].Value, 10);
            uint statusMaintenance = (uint)Convert.ToUInt64(FunctionArguments[PIDX_MAPPING_MAINTENANCE].Value, 10);
            uint statusCheckfunc = (uint)Convert.ToUInt64(FunctionArguments[PIDX_MAPPING_CHECKFUNC].Value, 10);

            // The converter takes the categories in failure, check-function, off-spec, maintenance
            // order, which differs from the slot order.
            string statusGDC = ConversionFF.ConvertFFMapping2GDC(statusFailure, statusCheckfunc, statusOffspec, statusMaintenance );
            m_statusInfo.SetMapping(statusGDC, true);

            ArrayList eventGroups = m_statusInfo.GetEventGroups(false);
            foreach (NE107Info.EventGroup eGroup in eventGroups)
            {
                if (eGroup != null)
                {
                    uint groupID = (uint)eGroup.ID;
                    // Only IDs 1 to 31 have a mask slot, and other groups are skipped.
                    if (groupID > 0 && groupID < 32)
                    {
                        uint groupMaskFF = (uint)Convert.ToUInt64(FunctionArguments[PIDX_MASKS_STARTINDEX_1 + groupID - 1].Value, 10);
                        string groupMaskGDC = ConversionFF.ConvertFFMask2GDC(groupMaskFF);
                        m_statusInfo.SetGroupMask(groupID, groupMaskGDC);
                    }
                }
            }
        }

        protected override void UpdateMappingFromControl()
        {
            uint statusFailure, statusOffspec, statusMaintenance, statusCheckfunc;
            // The out parameters follow the same failure, check-function, off-spec, maintenance
            // order as the reading side.
            ConversionFF.ConvertGDCMapping2FF(m_statusInfo.GetMapping(), out statusFailure, out statusCheckfunc, out statusOffspec, out statusMaintenance);

            FunctionArguments[PIDX_MAPPING_FAILURE].Value = statusFailure.ToString();
            FunctionArguments[PIDX_MAPPING_OFFSPEC].Value = statusOffspec.ToString();
            FunctionArguments[PIDX_MAPPING_MAINTENANCE].Value = statusMaintenance.ToString();
            FunctionArguments[PIDX_MAPPING_CHECKFUNC].Value = statusCheckfunc.ToString();

            ArrayList eventGroups = m_statusInfo.GetEventGroups(false);
            foreach (NE107Info.EventGroup eGroup in eventGroups)
            {
                if (eGroup != null)
                {
                    uint groupID = (uint)eGroup.ID;
                    if (groupID > 0 && groupID < 32)
                    {
                        uint groupMaskGDC = m_statusInfo.GetGroupMask(groupID);
                        uint groupMaskFF = ConversionFF.ConvertGDCMask2FF(groupMaskGDC);

                        // For example, group 3's mask is written as a decimal string to slot 6.
                        FunctionArguments[PIDX_MASKS_STARTINDEX_1 + groupID - 1].Value = groupMaskFF.ToString();
                    }
                }
            }
        }
    }
}
