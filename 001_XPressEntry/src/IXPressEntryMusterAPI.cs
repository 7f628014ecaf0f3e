using System.Collections.Generic;
using Ralvaria.Models;

namespace XPressEntry
{
    // Muster scans from the XPressEntry server; the object handed in as IXPressEntryAPI is cast
    // to this, so an implementation provides both. Nothing in this project implements it.
    public interface IXPressEntryMusterAPI
    {
        List<MusterActivityData> GetScannedMusterUsers(int iSiteID, string sFilter, int iMusterID, ref string sErr);
    }
}
