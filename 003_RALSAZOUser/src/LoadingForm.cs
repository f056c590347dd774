/*
 * Shows a small wait window whose label animates a trail of dots once a second while the program
 * works on another thread. The timer starts enabled from InitializeComponent. The load handler
 * centres the window and resets the counter. DoneLoading closes the window from any thread, and
 * closing it ends the window's own message loop.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;

namespace RALSAZO_User
{

    public class LoadingForm : Form
    {
        /// <summary>
        /// Counts timer ticks. Its remainder mod 6 picks how many dots follow the text, from none
        /// to five.
        /// </summary>
        int ticks;

        private IContainer components;
        private Label LoadingLabel;
        private System.Windows.Forms.Timer LoadingTimer;

        public LoadingForm()
        {
            InitializeComponent();
        }

        private void LoadingForm_Load(object sender, EventArgs e)
        {
            CenterToScreen();
            ticks = 0;
        }

        /// <summary>
        /// Fires every 1000 ms. For example, tick 7 gives 7 % 6 = 1, so one dot is shown.
        /// </summary>
        private void LoadingTimer_Tick(object sender, EventArgs e)
        {
            switch (ticks % 6)
            {
                case 0:
                    LoadingLabel.Text = "EWRv5-User is loading";
                    break;
                case 1:
                    LoadingLabel.Text = "EWRv5-User is loading.";
                    break;
                case 2:
                    LoadingLabel.Text = "EWRv5-User is loading..";
                    break;
                case 3:
                    LoadingLabel.Text = "EWRv5-User is loading...";
                    break;
                case 4:
                    LoadingLabel.Text = "EWRv5-User is loading....";
                    break;
                case 5:
                    LoadingLabel.Text = "EWRv5-User is loading.....";
                    break;
            }
            ticks++;
        }

        public void DoneLoading()
        {
            // A form may only be closed on the thread that created it, so a call from another
            // thread re-enters through Invoke and waits for it to finish.
            if (this.InvokeRequired)
            {
                this.Invoke(new InvokedCallback(DoneLoading));
                return;
            }
            Close();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new Container();
            this.LoadingLabel = new Label();
            this.LoadingTimer = new System.Windows.Forms.Timer(this.components);
            this.SuspendLayout();
            // 
            // LoadingLabel
            // 
            this.LoadingLabel.AutoSize = true;
            this.LoadingLabel.Font = new Font("Microsoft Sans Serif", 11.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.LoadingLabel.Location = new Point(14, 21);
            this.LoadingLabel.Name = "LoadingLabel";
            this.LoadingLabel.Size = new Size(156, 18);
            this.LoadingLabel.TabIndex = 1;
            this.LoadingLabel.Text = "EWRv5-User is loading...";
            this.LoadingLabel.UseWaitCursor = true;
            // 
            // LoadingTimer
            // 
            this.LoadingTimer.Enabled = true;
            this.LoadingTimer.Interval = 1000;
            this.LoadingTimer.Tick += new EventHandler(this.LoadingTimer_Tick);
            // 
            // LoadingForm
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(184, 61);
            this.ControlBox = false;
            this.Controls.Add(this.LoadingLabel);
            this.MaximizeBox = false;
            this.Name = "LoadingForm";
            this.Text = "Please Wait";
            this.Load += new EventHandler(this.LoadingForm_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private delegate void InvokedCallback();
    }
}
