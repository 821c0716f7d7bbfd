/*
 * Holds one row of the InvoiceKZDeclarationsInfo table: a good id, a declaration number, a product
 * number within that declaration and a quantity. Each property setter raises PropertyChanged under
 * the property's own name. Instances come from a DataRow, from explicit values, or empty. The
 * static methods use the shared GlobalData.WHPro.dbApp connection to read a good's rows, delete
 * them, insert one, update a quantity, or fetch the first row matching a declaration and product
 * number.
 */
using System.Collections.Generic;
using System;
using System.Data;
using System.Linq;
using System.ComponentModel;
using TelbebexUtilityCenter;

namespace InvoiceKazakhstan.Models.WhProDB.InvoiceKZ
{
    public class InvoiceKZDeclarationInfoRow : INotifyPropertyChanged
    {
        #region Private fields

        //!Remark: Все поля класса должны быть private
        private int id;
        private int goodId;
        private string declarationNumberForSnt;
        private string productNumberInDeclaration;
        /// <summary>
        /// Quantity recorded against this declaration line; read from the Qtty column as a double.
        /// </summary>
        private double qtty;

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

        public int GoodId
        {
            get => goodId; set
            {
                goodId = value;
                OnPropertyChanged("GoodId");
                
            }
        }

        public string DeclarationNumberForSnt
        {
            get => declarationNumberForSnt; set
            {
                declarationNumberForSnt = value;
                OnPropertyChanged("DeclarationNumberForSnt");
                
            }
        }

        public string ProductNumberInDeclaration
        {
            get => productNumberInDeclaration; set
            {
                productNumberInDeclaration = value;
                OnPropertyChanged("ProductNumberInDeclaration");
                
            }
        }

        public double Qtty
        {
            get => qtty; set
            {
                qtty = value;
                OnPropertyChanged("Qtty");
                
            }
        }
        #endregion Public properties

        #region Конструкторы
        /// <summary>
        /// Конструктор пустого объекта
        /// </summary>
        public InvoiceKZDeclarationInfoRow()
        {
        }

        /// <summary>
        /// Конструктор копирования класса
        /// </summary>
        /// <param name="_row">Строка таблицы InvoiceKZDeclarationsInfo</param>
        public InvoiceKZDeclarationInfoRow(System.Data.DataRow _row)
        {
            // ID, GoodID and Qtty must hold values, because Field of a value type throws on
            // DBNull. The two string columns may be null and stay null past ?.Trim().
            Id = _row.Field<int>("ID");
            GoodId = _row.Field<int>("GoodID"); 
            // Trimming removes padding, such as that of a fixed-width character column, so later
            // comparisons see the bare text.
            DeclarationNumberForSnt = _row.Field<string>("DeclarationNumberForSnt")?.Trim(); 
            ProductNumberInDeclaration = _row.Field<string>("ProductNumberInDeclaration")?.Trim(); 
            Qtty = _row.Field<double>("Qtty");

        }

        /// <summary>
        /// Конструктор параметрический, для использования 
        /// </summary>
        public InvoiceKZDeclarationInfoRow(int id, int goodId, string declarationNumberForSnt, string productNumberInDeclaration, double qtty)
        {
            Id = id;
            GoodId = goodId;
            DeclarationNumberForSnt = declarationNumberForSnt;
            ProductNumberInDeclaration = productNumberInDeclaration;
            Qtty = qtty;
        }

        #endregion Конструкторы

        //!Remark: Сработка PropertyChanged происходит только при изменении public свойства
        public void OnPropertyChanged(string prop = "")
        {
            // With no argument the event carries an empty property name, which WPF bindings take
            // to mean all properties changed.
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(prop));
        }

        public event PropertyChangedEventHandler PropertyChanged;


        #region Методы

        /// <summary>
        /// Get all DeclarationInfoRow for Good
        /// </summary>
        internal static List<InvoiceKZDeclarationInfoRow> GetDeclrationInfoList(int goodID)
        {
            var lDecInfo = new List<InvoiceKZDeclarationInfoRow>();
            
            var dbApp = TelbebexUtilityCenter.GlobalData.WHPro.dbApp;
            // goodID is an int, so only a number is placed into the query text; only the first
            // table of the result is read.
            var dsData = dbApp.ExecuteDataset($"Direct Select * From InvoiceKZDeclarationsInfo Where GoodID = {goodID}", new object[0]);

            // Each row becomes an object through the DataRow constructor; no matching rows give an
            // empty list rather than null.
            lDecInfo.AddRange(from System.Data.DataRow drRow in dsData.Tables[0].Rows select new InvoiceKZDeclarationInfoRow(drRow));

            return lDecInfo;
        }

        internal static void RemoveDeclrationInfoList(int goodID)
        {
            try
            {
                // Removes every row for the good in one statement. Any exception is caught and
                // discarded, so the method returns normally whether or not the delete ran.
                TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteNonQuery($"Direct Delete From InvoiceKZDeclarationsInfo Where GoodID = {goodID}");
            }
            catch (Exception)
            {
            }
        }

        internal static void InsertDeclrationInfoList(int goodID, string decl, string number, double qtty)
        {
            // No ID is supplied; the values go to the four ? marks in column order.
            string query = "DIRECT INSERT INTO InvoiceKZDeclarationsInfo(GoodID, DeclarationNumberForSnt, ProductNumberInDeclaration, Qtty) Values( ?, ?, ?, ?)";
            TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteNonQuery(query, new object[] { goodID, decl, number, qtty});
        }

        internal static void UpdateDeclarationInfoQtty(int goodID, string decl, string number, double qtty)
        {
            string query = "DIRECT UPDATE InvoiceKZDeclarationsInfo Set Qtty = ? Where GoodID = ? AND DeclarationNumberForSnt = ? AND ProductNumberInDeclaration = ?";
            // Values are listed in the order of the ? marks, so qtty comes first for the SET
            // clause, followed by the three WHERE keys. Every row matching good, declaration and
            // product number gets the new quantity.
            TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteNonQuery(query, new object[] {qtty,  goodID, decl, number });
        }

        internal static InvoiceKZDeclarationInfoRow GetDeclrationInfoRow(string dec, string num)
        {
            // Returned unchanged when nothing matches: Id and GoodId 0, Qtty 0, strings null,
            // never null itself.
            var infoRow = new InvoiceKZDeclarationInfoRow();

            var dbApp = TelbebexUtilityCenter.GlobalData.WHPro.dbApp;
            var dsData = dbApp.ExecuteDataset("Direct Select TOP(1) * From InvoiceKZDeclarationsInfo Where DeclarationNumberForSnt = ? AND ProductNumberInDeclaration = ?", new object[] { dec, num });

            // TOP(1) limits the result to one row, so the loop body runs at most once.
            foreach (System.Data.DataRow drRow in dsData.Tables[0].Rows)
            {
                infoRow = new InvoiceKZDeclarationInfoRow(drRow);   
            }

            return infoRow;
        }



        #endregion Методы


    }
}
