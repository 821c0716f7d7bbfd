/*
 * Holds one Objects record as a bindable object, where each setter stores the value and raises
 * PropertyChanged. It is filled from values or from a DataRow. Its ObjectGroup stays null until
 * LoadObjectGroupRow queries ObjectsGroups and wraps the first returned row in an ObjectGroupRow,
 * which then raises PropertyChanged for ObjectGroup.
 */
using System;
using System.Data;

namespace InvoiceKazakhstan.Models
{
    public class ObjectRow : System.ComponentModel.INotifyPropertyChanged
    {
        private int id;
        private string code;
        private string name;
        private string name2;
        private int priceGroup;
        private int isVeryUsed;
        private int groupId;
        private int deleted;
        /// <summary>
        /// Null after both constructors; only LoadObjectGroupRow or the setter fills it.
        /// </summary>
        private ObjectGroupRow objectGroup;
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

        public string Name2
        {
            get { return name2; }
            set { name2 = value; OnPropertyChanged("Name2"); }
        }

        public int PriceGroup
        {
            get { return priceGroup; }
            set { priceGroup = value; OnPropertyChanged("PriceGroup"); }
        }

        public int IsVeryUsed
        {
            get { return isVeryUsed; }
            set { isVeryUsed = value; OnPropertyChanged("IsVeryUsed"); }
        }

        public int GroupId
        {
            get { return groupId; }
            set { groupId = value; OnPropertyChanged("GroupId"); }
        }

        public int Deleted
        {
            get { return deleted; }
            set { deleted = value; OnPropertyChanged("Deleted"); }
        }

        public ObjectGroupRow ObjectGroup
        {
            get { return objectGroup; }
            set { objectGroup = value; OnPropertyChanged("ObjectGroup"); }
        }

        public ObjectRow()
        {
            
        }

        /// <summary>
        /// Assigns through the properties, so each assignment raises PropertyChanged, which reaches
        /// no one yet because no handler can be attached before construction ends.
        /// </summary>
        public ObjectRow(int id, string code, string name, string name2, int priceGroup, int isVeryUsed, int groupId, int deleted)
        {
            Id = id;
            Code = code;
            Name = name;
            Name2 = name2;
            PriceGroup = priceGroup;
            IsVeryUsed = isVeryUsed;
            GroupId = groupId;
            Deleted = deleted;
        }

        /// <summary>
        /// Field&lt;int&gt; unboxes without converting, so PriceGroup, IsVeryUsed, GroupID and
        /// Deleted must come back as Int32 values with no DBNull, or an InvalidCastException
        /// follows. String columns are trimmed, and DBNull leaves them null.
        /// </summary>
        public ObjectRow(DataRow _row)
        {
            Id = _row.Field<int>("ID");
            Code = _row.Field<string>("Code")?.Trim();
            Name = _row.Field<string>("Name")?.Trim();
            Name2 = _row.Field<string>("Name2")?.Trim();
            PriceGroup = _row.Field<int>("PriceGroup");
            IsVeryUsed = _row.Field<int>("IsVeryUsed");
            GroupId = _row.Field<int>("GroupID");
            Deleted = _row.Field<int>("Deleted");
        }

        /// <summary>
        /// The group id is an argument, not read from GroupId, so the two can differ. If no
        /// ObjectsGroups row matches, Rows[0] throws IndexOutOfRangeException and ObjectGroup keeps
        /// its old value.
        /// </summary>
        public void LoadObjectGroupRow(int _groupId)
        {
            ObjectGroup = new ObjectGroupRow(TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset("Direct Select * From ObjectsGroups Where ID = ?", new object[] { _groupId }).Tables[0].Rows[0]);
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        public void OnPropertyChanged(string prop = "")
        {
            if (PropertyChanged != null) PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(prop));
        }
    }
}
