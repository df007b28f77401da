/*
 * Static helpers that check facility names against the facility set held by
 * FacilityConfiguration's shared instance, and copy that set into KnowledgeMasters. The private
 * constructor means the class is used only through its static members.
 */
using System.Collections;

using Connectivity.Core.Exceptions;
using Connectivity.Core.Util;
using ConnectLib = Connectivity.Core.Util;

using Connectivity.Core.Objects;
using Connectivity.Core.Util;

namespace Connectivity.Core.DataAccess
{
  public class FacilitiesUtilities
  {
    private FacilitiesUtilities()
    {
    }

    /// <summary>
    /// Returns false at the first facility whose name fails the check, and true otherwise, so an
    /// empty list gives true. Each element must be a Facility, or the foreach cast throws.
    /// </summary>
    public static bool IsSupportedBySite(ArrayList facilities)
    {
      foreach (Facility facility in facilities)
      {
        if (!IsSupportedBySite(facility.Name))
        {
          return false;
        }
      }

      return true;
    }

    public static bool IsSupportedBySite(string facilityName)
    {
      return FacilityConfiguration.Instance().CheckFacility(facilityName);
    }

    /// <summary>
    /// Removes any existing entries in KnowledgeMasters and repopulates it with 
    /// the supported facilities entries.
    /// </summary>
    public static void SetInstalledFacilites()
    {
      KnowledgeMasters.ClearFacility();
      foreach (ConnectLib.Facility facility in ConnectLib.FacilityConfiguration.Instance().Facilities.Values)
      {
        KnowledgeMasters.SetFacility(facility);
      }
    }
  }
}
