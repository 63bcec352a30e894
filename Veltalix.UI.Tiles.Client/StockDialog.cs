/*
 * Loads a client's name and outstanding payables once through Init, then keeps a read-only
 * remaining figure updated as the write-off and payment boxes change. On confirm it checks the
 * input and books a write-off as a client ledger entry. It books a payment as a ledger entry plus
 * a cash income entry. It then asks the client table to recalculate payables. ConnStr must be set
 * before Init, because every data object is built from it.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Veltalix.UI.Tiles.Client
{
    public partial class StockDialog : Form
    {
        /// <summary>
        /// Holds the client id passed to Init; every ledger entry and the final recalculation are
        /// keyed on it.
        /// </summary>
        private long _ClientID = 0;
        /// <summary>
        /// Amount owed as loaded by Init; it is never updated afterwards, so the remaining figure
        /// is always derived from this baseline.
        /// </summary>
        private double _Payables = 0;
        private string _ConnStr;
        public StockDialog()
        {
            InitializeComponent();
            // Both boxes share one formula, so editing either one refreshes the remaining figure.
            editPanel3.TextChanged += new EventHandler(editPanel3_TextChanged);
            editPanel4.TextChanged += new EventHandler(editPanel4_TextChanged);
        }
        public string ConnStr
        {
            set { _ConnStr = value; }
            get { return _ConnStr; }
        }
        /// <summary>
        /// Reads the client once, showing its name and stored payables; the remaining box starts
        /// equal to that payables value.
        /// </summary>
        public void Init(long clientID)
        {
            _ClientID = clientID;
            using (Veltalix.Data.Tables.Client.ExecutionExp ee = new Data.Tables.Client.ExecutionExp(_ConnStr))
            {
                ee.GetDataByID(clientID);
                label2.Text = ee.Structure.Name;
                _Payables = ee.Structure.Payables;
            }
            this.editPanel1.Text = _Payables.ToString();
        }
        private void button1_Click(object sender, EventArgs e)
        {
            string summary = this.editPanel2.Text.Trim();
            string clientName=this.label2.Text;
            double writeOff = Veltalix.String.Source(editPanel3.Text.Trim()).toDouble;
            double paid = Veltalix.String.Source(editPanel4.Text.Trim()).toDouble;
            if (summary == "")
            {
                MessageBox.Show("摘要不能为空!");
                return;
            }
            // Rejecting the case where both amounts are zero guarantees that at least one entry is
            // written before recalculation.
            if (writeOff == 0 && paid == 0)
            {
                MessageBox.Show("账目减免和支付金额不能同时为0!");
                return;
            }
            if (writeOff != 0)
            {
                using (Veltalix.Data.Tables.ClientAccounts.Execution ea = new Data.Tables.ClientAccounts.Execution(_ConnStr))
                {
                    ea.Structure.Date = Veltalix.Time.Now.toCommonFormatDateString;
                    ea.Structure.ClientID = _ClientID;
                    // A write-off is stored as a negative payable, so writing off 50 adds -50. The
                    // user's summary goes into Remarks, while Summary gets a fixed label.
                    ea.Structure.Payables = -writeOff;
                    ea.Structure.Paid = 0;
                    ea.Structure.Receipt ="";
                    ea.Structure.Remarks = summary;
                    ea.Structure.Summary = "账目减免";
                    ea.Structure.Time = Veltalix.Time.Now.toCommonFormatString;
                    ea.Structure.UserName = "管理员";
                    ea.Add();
                } 
            }
            if (paid != 0)
            {
                using (Veltalix.Data.Tables.ClientAccounts.Execution ea = new Data.Tables.ClientAccounts.Execution(_ConnStr))
                {
                    ea.Structure.Date = Veltalix.Time.Now.toCommonFormatDateString;
                    ea.Structure.ClientID = _ClientID;
                    // A positive amount is booked as paid. A negative amount is turned into a
                    // positive payable, so -30 gives Payables 30 and Paid 0.
                    if (paid > 0)
                    {
                        ea.Structure.Payables = 0;
                        ea.Structure.Paid = paid;
                    }
                    else
                    {
                        ea.Structure.Payables = -paid;
                        ea.Structure.Paid = 0;
                    }
                    ea.Structure.Receipt ="";
                    ea.Structure.Remarks = "";
                    ea.Structure.Summary = summary;
                    ea.Structure.Time = Veltalix.Time.Now.toCommonFormatString;
                    ea.Structure.UserName = "管理员";
                    ea.Add();
                }

                using (Veltalix.Data.Tables.Accounts.ExecutionExp ea2 = new Data.Tables.Accounts.ExecutionExp(_ConnStr))
                {
                    ea2.Structure.Category = "应收账款";
                    ea2.Structure.Date = Veltalix.Time.Now.toCommonFormatDateString;
                    // Cash income receives the entered amount unchanged, so a negative payment
                    // becomes negative income.
                    ea2.Structure.Income = paid;
                    ea2.Structure.Outlay = 0;
                    ea2.Structure.Receipt ="";
                    ea2.Structure.Remarks = "";
                    ea2.Structure.Summary = "客户["+clientName+"]"+summary;
                    ea2.Structure.Time = Veltalix.Time.Now.toCommonFormatString;
                    ea2.Add();
                }
            }
            using (Veltalix.Data.Tables.Client.ExecutionExp ea = new Data.Tables.Client.ExecutionExp(_ConnStr))
            {
                // Runs after the Add calls above, so the recalculation sees the new entries.
                ea.PayablesRecalculatedByID(_ClientID);
            }
            // Setting DialogResult closes a modal dialog and reports success to the caller.
            this.DialogResult = DialogResult.OK;
        }
        private void StockDialog_Load(object sender, EventArgs e)
        {
        } 

       
        private void editPanel3_TextChanged(object sender, EventArgs e)
        {
            double writeOff = Veltalix.String.Source(editPanel3.Text.Trim()).toDouble;
            double paid = Veltalix.String.Source(editPanel4.Text.Trim()).toDouble;
            // For example, owed 200, write-off 50 and paid 30 show 120.
            this.editPanel1.Text = (_Payables - writeOff-paid).ToString();
        }
        private void editPanel4_TextChanged(object sender, EventArgs e)
        {
            double writeOff = Veltalix.String.Source(editPanel3.Text.Trim()).toDouble;
            double paid = Veltalix.String.Source(editPanel4.Text.Trim()).toDouble;
            this.editPanel1.Text = (_Payables - writeOff-paid).ToString();
        }
        private void button2_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
        }

        private void editPanel3_Load(object sender, EventArgs e)
        {

        }
    }
}
