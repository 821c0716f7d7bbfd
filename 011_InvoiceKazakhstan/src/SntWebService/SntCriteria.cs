/*
 * Holds the inputs of an SNT update query for a bound view. Setting dateFrom, dateTo, direction or
 * lastEventDate raises OnPropertyChanged through NotifyModel, while lastSntId and limit change
 * without notification.
 */
using System;
using InvoiceKazakhstan.Models;

namespace InvoiceKazakhstan.SntWebService
{
    /// <summary>What an SNT update query asks for: direction, date range, where the last block ended, block size.</summary>
    public class SntCriteria : NotifyModel
    {
        /// <summary>
        /// dateFrom starts at today's midnight, dateTo at the moment of construction, and
        /// lastEventDate at DateTime.MinValue.
        /// </summary>
        private DateTime _dateFrom = DateTime.Today, _dateTo = DateTime.Now, _lastEventDate;
        private SntDirection _direction;
        public DateTime dateFrom { get { return _dateFrom; } set { _dateFrom = value; OnPropertyChanged("dateFrom"); } }
        public DateTime dateTo { get { return _dateTo; } set { _dateTo = value; OnPropertyChanged("dateTo"); } }
        public SntDirection direction { get { return _direction; } set { _direction = value; OnPropertyChanged("direction"); } }
        public DateTime lastEventDate { get { return _lastEventDate; } set { _lastEventDate = value; OnPropertyChanged("lastEventDate"); } }
        public long lastSntId { get; set; }
        public int limit { get; set; }
    }
}
