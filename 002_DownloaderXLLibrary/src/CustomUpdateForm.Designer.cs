namespace DownloaderXLLibrary
{
	public partial class CustomUpdateForm : global::System.Windows.Forms.Form
	{
		internal virtual global::System.Windows.Forms.Button ButtonRun
		{
			get
			{
				return this._ButtonRun;
			}
			[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set
			{
				global::System.EventHandler value2 = new global::System.EventHandler(this.ButtonRun_Click);
				global::System.Windows.Forms.Button buttonRun = this._ButtonRun;
				if (buttonRun != null)
				{
					buttonRun.Click -= value2;
				}
				this._ButtonRun = value;
				buttonRun = this._ButtonRun;
				if (buttonRun != null)
				{
					buttonRun.Click += value2;
				}
			}
		}
		internal virtual global::System.Windows.Forms.Button ButtonCheckUncheck
		{
			get
			{
				return this._ButtonCheckUncheck;
			}
			[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set
			{
				global::System.EventHandler value2 = new global::System.EventHandler(this.ButtonCheckUncheck_Click);
				global::System.Windows.Forms.Button buttonCheckUncheck = this._ButtonCheckUncheck;
				if (buttonCheckUncheck != null)
				{
					buttonCheckUncheck.Click -= value2;
				}
				this._ButtonCheckUncheck = value;
				buttonCheckUncheck = this._ButtonCheckUncheck;
				if (buttonCheckUncheck != null)
				{
					buttonCheckUncheck.Click += value2;
				}
			}
		}
		internal virtual global::System.Windows.Forms.Label LabelCountOf
		{
			get
			{
				return this._LabelCountOf;
			}
			[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set
			{
				this._LabelCountOf = value;
			}
		}
		internal virtual global::System.Windows.Forms.ProgressBar ProgressBarProcess
		{
			get
			{
				return this._ProgressBarProcess;
			}
			[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set
			{
				this._ProgressBarProcess = value;
			}
		}
		internal virtual global::System.Windows.Forms.DataGridView DataGridViewMacros
		{
			get
			{
				return this._DataGridViewMacros;
			}
			[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set
			{
				global::System.Windows.Forms.DataGridViewCellEventHandler value2 = new global::System.Windows.Forms.DataGridViewCellEventHandler(this.DataGridViewMacros_CellValueChanged);
				global::System.EventHandler value3 = new global::System.EventHandler(this.DataGridViewMacros_CurrentCellDirtyStateChanged);
				global::System.Windows.Forms.DataGridView dataGridViewMacros = this._DataGridViewMacros;
				if (dataGridViewMacros != null)
				{
					dataGridViewMacros.CellValueChanged -= value2;
					dataGridViewMacros.CurrentCellDirtyStateChanged -= value3;
				}
				this._DataGridViewMacros = value;
				dataGridViewMacros = this._DataGridViewMacros;
				if (dataGridViewMacros != null)
				{
					dataGridViewMacros.CellValueChanged += value2;
					dataGridViewMacros.CurrentCellDirtyStateChanged += value3;
				}
			}
		}
		internal virtual global::System.Windows.Forms.DataGridViewCheckBoxColumn Column1
		{
			get
			{
				return this._Column1;
			}
			[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set
			{
				this._Column1 = value;
			}
		}
		internal virtual global::System.Windows.Forms.DataGridViewTextBoxColumn Column2
		{
			get
			{
				return this._Column2;
			}
			[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set
			{
				this._Column2 = value;
			}
		}
		internal virtual global::System.Windows.Forms.DataGridViewTextBoxColumn Column3
		{
			get
			{
				return this._Column3;
			}
			[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set
			{
				this._Column3 = value;
			}
		}
		[global::System.Diagnostics.DebuggerNonUserCode()]
		protected override void Dispose(bool disposing)
		{
			try
			{
				if (disposing && this.components != null)
				{
					this.components.Dispose();
				}
			}
			finally
			{
				base.Dispose(disposing);
			}
		}
		[global::System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
			global::System.ComponentModel.ComponentResourceManager resources = new global::System.ComponentModel.ComponentResourceManager(typeof(global::DownloaderXLLibrary.CustomUpdateForm));
			global::System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle = new global::System.Windows.Forms.DataGridViewCellStyle();
			global::System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new global::System.Windows.Forms.DataGridViewCellStyle();
			global::System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle3 = new global::System.Windows.Forms.DataGridViewCellStyle();
			this.ButtonRun = new global::System.Windows.Forms.Button();
			this.ButtonCheckUncheck = new global::System.Windows.Forms.Button();
			this.LabelCountOf = new global::System.Windows.Forms.Label();
			this.ProgressBarProcess = new global::System.Windows.Forms.ProgressBar();
			this.DataGridViewMacros = new global::System.Windows.Forms.DataGridView();
			this.Column1 = new global::System.Windows.Forms.DataGridViewCheckBoxColumn();
			this.Column2 = new global::System.Windows.Forms.DataGridViewTextBoxColumn();
			this.Column3 = new global::System.Windows.Forms.DataGridViewTextBoxColumn();
			((global::System.ComponentModel.ISupportInitialize)this.DataGridViewMacros).BeginInit();
			this.SuspendLayout();
			resources.ApplyResources(this.ButtonRun, "ButtonRun");
			this.ButtonRun.Name = "ButtonRun";
			this.ButtonRun.UseVisualStyleBackColor = true;
			resources.ApplyResources(this.ButtonCheckUncheck, "ButtonCheckUncheck");
			this.ButtonCheckUncheck.Name = "ButtonCheckUncheck";
			this.ButtonCheckUncheck.UseVisualStyleBackColor = true;
			resources.ApplyResources(this.LabelCountOf, "LabelCountOf");
			this.LabelCountOf.Name = "LabelCountOf";
			resources.ApplyResources(this.ProgressBarProcess, "ProgressBarProcess");
			this.ProgressBarProcess.Name = "ProgressBarProcess";
			this.DataGridViewMacros.AllowUserToAddRows = false;
			this.DataGridViewMacros.AllowUserToDeleteRows = false;
			resources.ApplyResources(this.DataGridViewMacros, "DataGridViewMacros");
			dataGridViewCellStyle.Alignment = global::System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
			dataGridViewCellStyle.BackColor = global::System.Drawing.SystemColors.Control;
			dataGridViewCellStyle.Font = new global::System.Drawing.Font("Microsoft Sans Serif", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, 204);
			dataGridViewCellStyle.ForeColor = global::System.Drawing.SystemColors.WindowText;
			dataGridViewCellStyle.SelectionBackColor = global::System.Drawing.SystemColors.Highlight;
			dataGridViewCellStyle.SelectionForeColor = global::System.Drawing.SystemColors.HighlightText;
			dataGridViewCellStyle.WrapMode = global::System.Windows.Forms.DataGridViewTriState.True;
			this.DataGridViewMacros.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle;
			this.DataGridViewMacros.ColumnHeadersHeightSizeMode = global::System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.DataGridViewMacros.Columns.AddRange(new global::System.Windows.Forms.DataGridViewColumn[]
			{
				this.Column1,
				this.Column2,
				this.Column3
			});
			dataGridViewCellStyle2.Alignment = global::System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
			dataGridViewCellStyle2.BackColor = global::System.Drawing.SystemColors.Window;
			dataGridViewCellStyle2.Font = new global::System.Drawing.Font("Microsoft Sans Serif", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, 204);
			dataGridViewCellStyle2.ForeColor = global::System.Drawing.SystemColors.ControlText;
			dataGridViewCellStyle2.SelectionBackColor = global::System.Drawing.SystemColors.Highlight;
			dataGridViewCellStyle2.SelectionForeColor = global::System.Drawing.SystemColors.HighlightText;
			dataGridViewCellStyle2.WrapMode = global::System.Windows.Forms.DataGridViewTriState.False;
			this.DataGridViewMacros.DefaultCellStyle = dataGridViewCellStyle2;
			this.DataGridViewMacros.Name = "DataGridViewMacros";
			dataGridViewCellStyle3.Alignment = global::System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
			dataGridViewCellStyle3.BackColor = global::System.Drawing.SystemColors.Control;
			dataGridViewCellStyle3.Font = new global::System.Drawing.Font("Microsoft Sans Serif", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, 204);
			dataGridViewCellStyle3.ForeColor = global::System.Drawing.SystemColors.WindowText;
			dataGridViewCellStyle3.SelectionBackColor = global::System.Drawing.SystemColors.Highlight;
			dataGridViewCellStyle3.SelectionForeColor = global::System.Drawing.SystemColors.HighlightText;
			dataGridViewCellStyle3.WrapMode = global::System.Windows.Forms.DataGridViewTriState.True;
			this.DataGridViewMacros.RowHeadersDefaultCellStyle = dataGridViewCellStyle3;
			this.DataGridViewMacros.RowHeadersVisible = false;
			this.Column1.Frozen = true;
			resources.ApplyResources(this.Column1, "Column1");
			this.Column1.Name = "Column1";
			this.Column1.Resizable = global::System.Windows.Forms.DataGridViewTriState.True;
			this.Column1.SortMode = global::System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
			this.Column2.Frozen = true;
			resources.ApplyResources(this.Column2, "Column2");
			this.Column2.Name = "Column2";
			this.Column2.ReadOnly = true;
			resources.ApplyResources(this.Column3, "Column3");
			this.Column3.Name = "Column3";
			this.Column3.ReadOnly = true;
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = global::System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.DataGridViewMacros);
			this.Controls.Add(this.ProgressBarProcess);
			this.Controls.Add(this.LabelCountOf);
			this.Controls.Add(this.ButtonCheckUncheck);
			this.Controls.Add(this.ButtonRun);
			this.FormBorderStyle = global::System.Windows.Forms.FormBorderStyle.SizableToolWindow;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "CustomUpdateForm";
			((global::System.ComponentModel.ISupportInitialize)this.DataGridViewMacros).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		private global::System.Windows.Forms.Button _ButtonRun;
		private global::System.Windows.Forms.Button _ButtonCheckUncheck;
		private global::System.Windows.Forms.Label _LabelCountOf;
		private global::System.Windows.Forms.ProgressBar _ProgressBarProcess;
		private global::System.Windows.Forms.DataGridView _DataGridViewMacros;
		private global::System.Windows.Forms.DataGridViewCheckBoxColumn _Column1;
		private global::System.Windows.Forms.DataGridViewTextBoxColumn _Column2;
		private global::System.Windows.Forms.DataGridViewTextBoxColumn _Column3;
		private global::System.ComponentModel.IContainer components;
	}
}
