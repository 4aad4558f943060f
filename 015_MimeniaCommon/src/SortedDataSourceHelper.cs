/*
 * Sorts a GridView's data kept in a page's ViewState under the keys "DataSetGrid",
 * "SortExpression" and "SortDirection". SetSortedDataSet stores the DataSet. SortingGridView,
 * which takes a GridView's sort event, reads the last sort state from these keys, picks the new
 * direction, rebinds the grid and saves the state back. GetSortedDataViewHistory reapplies the
 * saved state to a DataSet, so a page can rebind without losing the user's order.
 */
using System;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data;

namespace Mimenia.Common
{
    public static class SortedDataSourceHelper
    {
        /// <summary>
        /// Only the first table is used, so the DataSet needs at least one table; a null DataSet
        /// gives null. For "Nome" and Descending, the sort becomes "Nome DESC".
        /// </summary>
        public static DataView GetSortedDataView(DataSet ds, string sortExpression, SortDirection sortDirection)
        {
            DataView dv = null;
            if (ds != null)
            {
                string direction;
                dv = new DataView(ds.Tables[0]);

                if (sortDirection == SortDirection.Ascending)
                {
                    direction = "ASC";
                }
                else
                {
                    direction = "DESC";
                }
                
                dv.Sort = sortExpression + " " + direction;
            }
            return dv;
        }
        
        /// <summary>
        /// Returns false without touching the grid if any argument is null; otherwise sender must
        /// be a GridView, or the cast throws.
        /// </summary>
        public static bool SortingGridView(Object sender, GridViewSortEventArgs e, StateBag viewState)
        {
            if (sender == null || e == null || viewState == null)
                return false;

            string previousSortExpression = string.Empty;
            GridView grid = (GridView)sender;
            DataSet dataSet = null;

            if (viewState["DataSetGrid"] != null)
                dataSet = (DataSet)viewState["DataSetGrid"];

            if (viewState["SortExpression"] != null)
                previousSortExpression = viewState["SortExpression"].ToString();

            if (viewState["SortDirection"] != null)
                e.SortDirection = (SortDirection)viewState["SortDirection"];

            // Clicking the same column flips the saved direction: a saved "Nome" Ascending becomes
            // Descending. A different column, such as "Data" after "Nome", always starts
            // Ascending.
            if (!previousSortExpression.Equals(e.SortExpression))
            {
                e.SortDirection = SortDirection.Ascending;
            }
            else
            {
                if (e.SortDirection.Equals(SortDirection.Ascending))
                {
                    e.SortDirection = SortDirection.Descending;
                }
                else
                {
                    e.SortDirection = SortDirection.Ascending;
                }
            }

            // With no DataSet stored in ViewState, the grid is bound to null.
            grid.DataSource = GetSortedDataView(dataSet, e.SortExpression, e.SortDirection);
            grid.DataBind();
            
            // Saved after binding so the next click can compare and toggle against it.
            viewState["SortExpression"] = e.SortExpression;
            viewState["SortDirection"] = e.SortDirection;

            return true;
        }

        /// <summary>
        /// Método que recupera o último DataView obtido pela ordenacão atraves do SortDirection e SortExpression
        /// </summary>
        /// <param name="ds">DataSet que será retirado os dados</param>
        /// <param name="viewState">Página contendo o último SortDirection e SortExpression</param>
        /// <returns>Retorna o último DataView obtido atraves da ordenacão </returns>
        public static DataView GetSortedDataViewHistory(DataSet ds, StateBag viewState)
        {
            if (ds == null || viewState == null)
                return null;

            // Until one sort has been saved, the first table is returned unsorted.
            if (viewState["SortExpression"] == null || viewState["SortDirection"] == null)
                return new DataView(ds.Tables[0]);

            string sortExpression = string.Empty;
            SortDirection sortDirection = SortDirection.Ascending;

            if (viewState["SortExpression"] != null)
                sortExpression = viewState["SortExpression"].ToString();

            if (viewState["SortDirection"] != null)
                sortDirection = (SortDirection)viewState["SortDirection"];

            return GetSortedDataView(ds, sortExpression, sortDirection);
        }

        public static void SetSortedDataSet(DataSet ds, StateBag viewState)
        {
            viewState["DataSetGrid"] = ds;
        }
    }
}
