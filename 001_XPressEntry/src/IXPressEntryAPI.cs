using System.Collections.Generic;
using Ralvaria.Models;

namespace XPressEntry
{
    // The XPressEntry server's data, as the map view window reads it when it is given an API
    // instead of a database. Nothing in this project implements it. sErr carries the error text.
    public interface IXPressEntryAPI
    {
        // Fills summary.query_result_value from summary.query_sql.
        bool GetMapViewSummary(ref MapViewSummaryData summary, ref string sErr);

        List<MapViewSummaryData> GetMapViewSummaries(int iMapViewID, ref string sErr);

        // sWhere is a SQL condition ("" for all); sOrderBy the " ORDER BY ..." text or "".
        List<BaseData> FindDataObjects(modXPEModelDataTypes.ApplicationDataTypes eType, string sWhere, int iOffset, int iLimit, string sOrderBy, ref string sErr);

        BaseData GetDataObject(modXPEModelDataTypes.ApplicationDataTypes eType, int iID, ref string sErr);
    }
}
