using SolidEdgePart_VALRETIA;
using VALRETIA.SolidEdge.Basic;

namespace GarteRel
{
  partial class CamModelDefinition
  {
    /// <summary>
    /// Writes the user's comment into the file properties of the CAM model.
    /// </summary>
    private bool SetProperties(PartDocument oNewDoc)
    {
      if (string.IsNullOrEmpty(Comment))
        return true;
      return SEProperties.SetDocPropertyByName(oNewDoc, "Comments", Comment);
    }
  }
}
