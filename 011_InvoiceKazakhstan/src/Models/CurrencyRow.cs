using TelbebexUtilityCenter;
using System;
using System.Data;
using System.ComponentModel;

namespace InvoiceKazakhstan.Models
{
    /// <summary>
    /// Запись с данными валюты
    /// </summary>
    public class CurrencyRow : INotifyPropertyChanged
    {
        #region Поля

        /// <summary>
        /// Код записи
        /// </summary>
        private int id;

        /// <summary>
        /// Код валюты
        /// </summary>
        private string currency;

        /// <summary>
        /// Полное наименование
        /// </summary>
        private string description;

        /// <summary>
        /// Курс валюты
        /// </summary>
        private double exchangeRate;

        /// <summary>
        /// Признак, означающий удалена ли запись
        /// </summary>
        private int deleted;
        #endregion

        #region Свойства

        /// <summary>
        /// Код записи
        /// </summary>
        public int Id
        {
            // Every setter in this class raises PropertyChanged on each assignment, even when the
            // value does not change.
            get { return id; }
            set
            {
                id = value;
                OnPropertyChanged("Id");
            }
        }

        /// <summary>
        /// Код
        /// </summary>
        public string Currency
        {
            get { return currency; }
            set
            {
                currency = value;
                OnPropertyChanged("Currency");
            }
        }

        /// <summary>
        /// Полное наименование
        /// </summary>
        public string Description
        {
            get { return description; }
            set
            {
                description = value;
                OnPropertyChanged("Description");
            }
        }

        /// <summary>
        /// Курс валюты
        /// </summary>
        public double ExchangeRate
        {
            get { return exchangeRate; }
            set
            {
                exchangeRate = value;
                OnPropertyChanged("ExchangeRate");
            }
        }

        /// <summary>
        /// Признак, означающий удалена ли запись
        /// </summary>
        public int Deleted
        {
            get { return deleted; }
            set
            {
                deleted = value;
                OnPropertyChanged("Deleted");
            }
        }
        #endregion

        /// <summary>
        /// Leaves Id, ExchangeRate and Deleted at 0 and the strings null until set.
        /// </summary>
        public CurrencyRow() { }
        /// <summary>
        /// Field&lt;T&gt; needs the exact column type and a non-NULL value for ID, ExchangeRate and
        /// Deleted, or it throws InvalidCastException. Currency and Description are trimmed without
        /// a null check, so a NULL there throws as well.
        /// </summary>
        public CurrencyRow(DataRow _goodRow)
        {
            Id = _goodRow.Field<int>("ID");
            Currency = _goodRow.Field<string>("Currency").Trim();
            Description = _goodRow.Field<string>("Description").Trim();
            ExchangeRate = _goodRow.Field<double>("ExchangeRate");
            Deleted = _goodRow.Field<int>("Deleted");
        }

        /// <summary>
        /// Values are stored as given, without the trimming done when reading a DataRow.
        /// </summary>
        public CurrencyRow(int id, string currency, string description, double exchangeRate, int deleted)
        {
            Id = id;
            Currency = currency;
            Description = description;
            ExchangeRate = exchangeRate;
            Deleted = deleted;
        }

        #region Всплывающее событие при изменении любого свойства класса

        /// <summary>
        /// Уведомляет интерфейс об изменениии определенного параметра,
        /// если в параметрах не указан ни один, то будут обновлены все параметры
        /// </summary>
        /// <param name="prop">Свойство, которое изменилось</param>
        public void OnPropertyChanged(string prop = "")
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(prop));
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;
        #endregion
    }
}
