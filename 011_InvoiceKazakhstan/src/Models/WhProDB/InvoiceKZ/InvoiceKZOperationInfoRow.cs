using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Windows;

namespace InvoiceKazakhstan.Models.WhProDB.InvoiceKZ
{
    /// <summary>
    /// One row of InvoiceKZOperationsInfo. It links a source operation (SrcAcctId) to the operation
    /// it was merged into (AcctId). Every public setter raises PropertyChanged.
    /// </summary>
    public class InvoiceKZOperationInfoRow : INotifyPropertyChanged
    {
        #region Private fields

        //!Remark: Все поля класса должны быть private
        private int id;
        private int acctId;
        private int srcAcctId;
        private int operType;
        private DateTime date;

        #endregion Private fields

        #region Public properties

        //!Remark: Все внешние свойства доступа к полям класса должны быть public
        //!Remark: Для того, чтобы работало связывание данных UI с полями данных, все такие свойства должны быть у INotifyPropertyChanged
        //!Remark: INotifyPropertyChanged вызывается при изменении внешнего свойства public, но не вызывается при изменении внутреннего поля private
        public int Id 
        { get => id; set 
            {
                id = value;
                OnPropertyChanged("Id");
                //Вызов INotifyPropertyChanged в каждом свойстве public      
            }
        }

        public int OperType
        {
            get => operType; set
            {
                operType = value;
                OnPropertyChanged("OperType");
            }
        }

        public int AcctId
        {
            get => acctId; set
            {
                acctId = value;
                OnPropertyChanged("AcctId");
            }
        }

        public int SrcAcctId
        {
            get => srcAcctId; set
            {
                srcAcctId = value;
                OnPropertyChanged("SrcAcctId");
            }
        }

        public DateTime Date
        {
            get => date; set
            {
                date = value;
                OnPropertyChanged("Date");
            }
        }


        #endregion Public properties

        #region Конструкторы
        /// <summary>
        /// Конструктор пустого объекта
        /// </summary>
        public InvoiceKZOperationInfoRow()
        {
        }

        /// <summary>
        /// Конструктор копирования класса
        /// </summary>
        /// <param name="_row">Строка таблицы InvoiceKZOperationsInfo</param>
        public InvoiceKZOperationInfoRow(System.Data.DataRow _row)
        {
            // Field<T> unboxes exactly, so the columns must be int and DateTime. A NULL in any of
            // them throws here.
            Id = _row.Field<int>("ID");
            OperType = _row.Field<int>("OperType");
            AcctId = _row.Field<int>("AcctID");
            SrcAcctId = _row.Field<int>("SrcAcctID");
            Date = _row.Field<DateTime>("Date");

        }

        /// <summary>
        /// Конструктор параметрический, для использования 
        /// </summary>
        public InvoiceKZOperationInfoRow(int id, int operType, int acctId, int srcAcctId, DateTime date)
        {
            Id = id;
            OperType = operType;
            AcctId = acctId;
            SrcAcctId = srcAcctId;
            Date = date;
        }

        #endregion Конструкторы


        #region Методы

        /// <summary>
        /// Get merged acct
        /// </summary>
        /// <param name="_srcAcct">Source acct</param>
        /// <returns>Merged_Acct</returns>
        internal static int GetMergedAcct(int _srcAcct)
        {
            var dbApp = TelbebexUtilityCenter.GlobalData.WHPro.dbApp;
            // Only one AcctID comes back, even if several rows share this source.
            var _acct = dbApp.ExecuteScalar($"Direct Select AcctID From InvoiceKZOperationsInfo Where SrcAcctID = ?", new object[] { _srcAcct });
            
            // No matching row gives null, which is reported as 0. So 0 means the source was not
            // merged into anything.
            if (_acct != null)
            {
                return (int)_acct;
            }
            else
            {
                return 0;
            }
        }

        /// <summary>
        /// Reverse lookup: every source operation merged into _acct, in the order the rows come
        /// back.
        /// </summary>
        internal static List<int> GetSrcAccts(int _acct)
        {
            var dbApp = TelbebexUtilityCenter.GlobalData.WHPro.dbApp;
            var _src = new List<int>();

            var ds = dbApp.ExecuteDataset("Direct Select * From InvoiceKZOperationsInfo Where AcctID = ?", new object[] { _acct });
            
            // A null dataset yields an empty list, not null, so callers can iterate the result
            // without checking.
            if (ds != null) 
            {
                foreach (System.Data.DataRow dr in ds.Tables[0].Rows)
                    _src.Add(dr.Field<int>("SrcAcctID"));
            }
            
            return _src;
        }

        #endregion Методы

        //!Remark: Сработка PropertyChanged происходит только при изменении public свойства
        public void OnPropertyChanged(string prop = "")
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(prop));
        }

        public event PropertyChangedEventHandler PropertyChanged;


    }
}
