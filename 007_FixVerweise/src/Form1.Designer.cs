namespace FixVerweise
{
    [global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
    public partial class Form1 : global::System.Windows.Forms.Form
    {

        public Form1()
        {
            Load += Form1_Load;
            colorCynerenOrange = global::System.Drawing.Color.FromArgb(242, 142, 0);
            colorCynerenYellow = global::System.Drawing.Color.FromArgb(236, 252, 80);
            colorCynerenGreen = global::System.Drawing.Color.FromArgb(30, 215, 96);
            colorCynerenRed1 = global::System.Drawing.Color.FromArgb(255, 76, 76);
            colorCynerenRed2 = global::System.Drawing.Color.FromArgb(237, 28, 36);
            strBasePath = global::System.Environment.ExpandEnvironmentVariables("%systemroot%\\SysWOW64\\");
            strPathToMSCOM = global::System.Environment.ExpandEnvironmentVariables("%systemroot%\\SysWOW64\\MSCOMCTL.OCX");

            // Dieser Aufruf ist für den Windows Form-Designer erforderlich.
            InitializeComponent();
        }

        // Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
        [global::System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components != null)
                    components.Dispose();
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        private global::System.ComponentModel.IContainer components;

        [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("LabelMessage")]
        private global::System.Windows.Forms.Label _LabelMessage;

        internal virtual global::System.Windows.Forms.Label LabelMessage
        {
            get
            {
                return _LabelMessage;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _LabelMessage = value;
            }
        }

        [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("ButtonMSCOM")]
        private global::System.Windows.Forms.Button _ButtonMSCOM;

        internal virtual global::System.Windows.Forms.Button ButtonMSCOM
        {
            get
            {
                return _ButtonMSCOM;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                var eventHandler = new global::System.EventHandler(ButtonMSCOM_Click);
                var buttonMSCOM = _ButtonMSCOM;
                if (buttonMSCOM != null)
                {
                    buttonMSCOM.Click -= eventHandler;
                }

                _ButtonMSCOM = value;
                buttonMSCOM = _ButtonMSCOM;
                if (buttonMSCOM != null)
                {
                    buttonMSCOM.Click += eventHandler;
                }
            }
        }

        [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("Labelunderline")]
        private global::System.Windows.Forms.Label _Labelunderline;

        internal virtual global::System.Windows.Forms.Label Labelunderline
        {
            get
            {
                return _Labelunderline;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _Labelunderline = value;
            }
        }

        [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("TimerClose")]
        private global::System.Windows.Forms.Timer _TimerClose;

        internal virtual global::System.Windows.Forms.Timer TimerClose
        {
            get
            {
                return _TimerClose;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                var eventHandler = new global::System.EventHandler(TimerClose_Tick);
                var timerClose = _TimerClose;
                if (timerClose != null)
                {
                    timerClose.Tick -= eventHandler;
                }

                _TimerClose = value;
                timerClose = _TimerClose;
                if (timerClose != null)
                {
                    timerClose.Tick += eventHandler;
                }
            }
        }

        // Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
        // Das Ändern kann mit dem Windows Form-Designer erfolgen.  
        // Verwenden Sie nicht den Code-Editor zum Ändern.
        [global::System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            components = new global::System.ComponentModel.Container();
            var resources = new global::System.ComponentModel.ComponentResourceManager(typeof(Form1));
            LabelMessage = new global::System.Windows.Forms.Label();
            ButtonMSCOM = new global::System.Windows.Forms.Button();
            Labelunderline = new global::System.Windows.Forms.Label();
            TimerClose = new global::System.Windows.Forms.Timer(components);
            SuspendLayout();
            // 
            // LabelMessage
            // 
            LabelMessage.Dock = global::System.Windows.Forms.DockStyle.Top;
            LabelMessage.ImageAlign = global::System.Drawing.ContentAlignment.MiddleRight;
            LabelMessage.Location = new global::System.Drawing.Point(0, 0);
            LabelMessage.Margin = new global::System.Windows.Forms.Padding(4, 0, 4, 0);
            LabelMessage.Name = "LabelMessage";
            LabelMessage.Padding = new global::System.Windows.Forms.Padding(0, 0, 0, 5);
            LabelMessage.Size = new global::System.Drawing.Size(464, 77);
            LabelMessage.TabIndex = 0;
            LabelMessage.Text = "Die MSCOM ist schon aktuell";
            LabelMessage.TextAlign = global::System.Drawing.ContentAlignment.BottomCenter;
            // 
            // ButtonMSCOM
            // 
            ButtonMSCOM.BackColor = global::System.Drawing.Color.FromArgb(0, 143, 215);
            ButtonMSCOM.FlatStyle = global::System.Windows.Forms.FlatStyle.Flat;
            ButtonMSCOM.ForeColor = global::System.Drawing.Color.FromArgb(248, 247, 250);
            ButtonMSCOM.Location = new global::System.Drawing.Point(153, 128);
            ButtonMSCOM.Margin = new global::System.Windows.Forms.Padding(4, 5, 4, 5);
            ButtonMSCOM.Name = "ButtonMSCOM";
            ButtonMSCOM.Size = new global::System.Drawing.Size(170, 35);
            ButtonMSCOM.TabIndex = 1;
            ButtonMSCOM.Text = "Verweise aktualisieren";
            ButtonMSCOM.UseVisualStyleBackColor = false;
            // 
            // Labelunderline
            // 
            Labelunderline.BackColor = global::System.Drawing.Color.FromArgb(0, 0, 0, 24);
            Labelunderline.Location = new global::System.Drawing.Point(15, 77);
            Labelunderline.Name = "Labelunderline";
            Labelunderline.Size = new global::System.Drawing.Size(435, 10);
            Labelunderline.TabIndex = 2;
            // 
            // TimerClose
            // 
            TimerClose.Interval = 3500;
            // 
            // Form1
            // 
            AutoScaleDimensions = new global::System.Drawing.SizeF(8f, 20f);
            AutoScaleMode = global::System.Windows.Forms.AutoScaleMode.Font;
            BackColor = global::System.Drawing.Color.FromArgb(248, 247, 250);
            ClientSize = new global::System.Drawing.Size(464, 177);
            Controls.Add(Labelunderline);
            Controls.Add(ButtonMSCOM);
            Controls.Add(LabelMessage);
            Font = new global::System.Drawing.Font("Segoe UI", 11.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, 0);
            FormBorderStyle = global::System.Windows.Forms.FormBorderStyle.FixedSingle;
            Icon = (global::System.Drawing.Icon)resources.GetObject("$this.Icon");
            Margin = new global::System.Windows.Forms.Padding(4, 5, 4, 5);
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "Form1";
            StartPosition = global::System.Windows.Forms.FormStartPosition.CenterScreen;
            Text = "Verweise aktualisieren";
            ResumeLayout(false);
        }
    }
}
