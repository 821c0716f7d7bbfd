/*
 * Holds one goods-group record (Id, Code, Name) as a bindable object whose setters each raise
 * PropertyChanged. It can be built empty, from values, or from a DataRow. A static query helper
 * returns the GoodRow objects whose GroupID column matches a given id, one per row of the result
 * table.
 */
using System.Collections.Generic;
using System.Data;

namespace InvoiceKazakhstan.Models
{
    public class GoodGroupRow : System.ComponentModel.INotifyPropertyChanged
    {
        private int id;
        private string code;
        private string name;

        public int Id
        {
            get { return id; }
            set { id = value; OnPropertyChanged("Id"); }
        }
        public string Code
        {
            get { return code; }
            set { code = value; OnPropertyChanged("Code"); }
        }
        public string Name
        {
            get { return name; }
            set { name = value; OnPropertyChanged("Name"); }
        }

        public GoodGroupRow()
        {

        }
        public GoodGroupRow(int _id, string _code, string _name)
        {
            Id = _id;
            Code = _code;
            Name = _name;
        }

        /// <summary>
        /// Reads ID, Code and Name with Field&lt;T&gt;: a DBNull ID throws, while DBNull strings
        /// become null. Unlike the other group rows, these strings are not trimmed, so padded
        /// values keep their spaces.
        /// </summary>
        public GoodGroupRow(DataRow _goodRow)
        {
            Id = _goodRow.Field<int>("ID");
            Code = _goodRow.Field<string>("Code");
            Name = _goodRow.Field<string>("Name");
        }

        public static List<GoodRow> GetGoodsByGroupId(int _groupId)
        {
            var goodRowList = new List<GoodRow>();
            // The ? placeholder takes _groupId from the parameter array, and only the first table
            // of the returned DataSet is read. An empty table yields an empty list rather than
            // null.
            var goodsTable = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset("Direct Select * From Goods Where GroupID = ?", new object[] { _groupId }).Tables[0];
            foreach (DataRow dr in goodsTable.Rows)
            {
                var goodRow = new GoodRow(dr);
                goodRowList.Add(goodRow);
            }
            return goodRowList;
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        public void OnPropertyChanged(string prop = "")
        {
            if (PropertyChanged != null) PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(prop));
        }
    }
}
