using System;
using System.Drawing;
using System.Management;
using System.Windows.Forms;

namespace RALSAZO_User
{
    /// <summary>
    /// Status window shown after collection: one read-only line per module of this run with its
    /// status entry (enabled, licence, status text), and a Close button.
    /// </summary>
    public class Form1 : Form
    {
        private ListView ModuleList;
        private Button CloseButton;

        public Form1()
        {
            InitializeComponent();
            foreach (RalratoModuleType moduleType in Enum.GetValues(typeof(RalratoModuleType)))
            {
                ListViewItem item = new ListViewItem(moduleType.ToString());
                ManagementObject status = null;
                EWR_Plus.EWR5Objects.TryGetValue(moduleType.ToString(), out status);
                foreach (string property in new string[] { "Enabled", "License", "Error" })
                {
                    object value = null;
                    try { value = status[property]; }
                    catch (Exception) { }
                    item.SubItems.Add(value == null ? RalratoUtils.strNotAvailable : value.ToString());
                }
                ModuleList.Items.Add(item);
            }
        }

        private void CloseButton_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void InitializeComponent()
        {
            this.ModuleList = new ListView();
            this.CloseButton = new Button();
            this.SuspendLayout();
            // 
            // ModuleList
            // 
            this.ModuleList.Columns.Add("Module", 120);
            this.ModuleList.Columns.Add("Enabled", 60);
            this.ModuleList.Columns.Add("License", 60);
            this.ModuleList.Columns.Add("Status", 250);
            this.ModuleList.FullRowSelect = true;
            this.ModuleList.Location = new Point(12, 12);
            this.ModuleList.Name = "ModuleList";
            this.ModuleList.Size = new Size(510, 130);
            this.ModuleList.TabIndex = 0;
            this.ModuleList.View = View.Details;
            // 
            // CloseButton
            // 
            this.CloseButton.Location = new Point(447, 150);
            this.CloseButton.Name = "CloseButton";
            this.CloseButton.Size = new Size(75, 23);
            this.CloseButton.TabIndex = 1;
            this.CloseButton.Text = "Close";
            this.CloseButton.Click += new EventHandler(this.CloseButton_Click);
            // 
            // Form1
            // 
            this.AcceptButton = this.CloseButton;
            this.ClientSize = new Size(534, 185);
            this.Controls.Add(this.ModuleList);
            this.Controls.Add(this.CloseButton);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.Name = "Form1";
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "EWRv5-User";
            this.ResumeLayout(false);
        }
    }
}
