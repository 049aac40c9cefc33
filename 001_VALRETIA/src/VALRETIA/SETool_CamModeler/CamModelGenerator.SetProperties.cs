/*
 * Puts the file handler's comment into the Comments property of the CAM part's SummaryInformation
 * set, and reports any failure through Mesg with false instead of letting it escape.
 */
using System;
using SolidEdgeFramework_VALRETIA;
using SolidEdgePart_VALRETIA;

namespace VALRETIA.SETool_CamModeler
{
    internal partial class CamModelGenerator
    {
        /// <summary>
        /// Writes the file handler's comment into the CAM model's summary information.
        /// </summary>
        bool SetProperties(PartDocument camDoc)
        {
            try
            {
                PropertySets fileProperties = (PropertySets)camDoc.Properties;
                fileProperties.Item("SummaryInformation").Item("Comments").Value = CamFileHandler.Comment;
                return true;
            }
            catch (Exception e)
            {
                Mesg.Show("Setting the file properties failed: " + e.Message, Common.Messages.ESeverty.Error);
                // Callers get only false, so the message shown here is the one place the failure's
                // details appear.
                return false;
            }
        }
    }
}
