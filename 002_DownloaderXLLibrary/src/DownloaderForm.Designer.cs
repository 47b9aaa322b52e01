using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Windows.Forms;
namespace DownloaderXLLibrary
{
	[DesignerGenerated()]
	public partial class DownloaderForm : System.Windows.Forms.Form
	{

		//Form overrides dispose to clean up the component list.
		[DebuggerNonUserCode()]
		protected override void Dispose(bool disposing)
		{
			try
			{
				if (disposing && components is object)
				{
					components.Dispose();
				}
			}
			finally
			{
				base.Dispose(disposing);
			}
		}

		//Required by the Windows Form Designer
		private System.ComponentModel.IContainer components;

		//NOTE: The following procedure is required by the Windows Form Designer
		//It can be modified using the Windows Form Designer.  
		//Do not modify it using the code editor.
		[DebuggerStepThrough()]
		private void InitializeComponent()
		{
			var resources = new System.ComponentModel.ComponentResourceManager(typeof(DownloaderForm));
			LabelMessage = new Label();
			ProgressBarProcess = new ProgressBar();
			LabelQuery = new Label();
			ButtonCancel = new Button();
			SuspendLayout();
			// 
			// LabelMessage
			// 
			resources.ApplyResources(LabelMessage, "LabelMessage");
			LabelMessage.Name = "LabelMessage";
			// 
			// ProgressBarProcess
			// 
			resources.ApplyResources(ProgressBarProcess, "ProgressBarProcess");
			ProgressBarProcess.Name = "ProgressBarProcess";
			// 
			// LabelQuery
			// 
			resources.ApplyResources(LabelQuery, "LabelQuery");
			LabelQuery.Name = "LabelQuery";
			// 
			// ButtonCancel
			// 
			resources.ApplyResources(ButtonCancel, "ButtonCancel");
			ButtonCancel.DialogResult = DialogResult.Cancel;
			ButtonCancel.Name = "ButtonCancel";
			ButtonCancel.UseVisualStyleBackColor = true;
			// 
			// DownloaderForm
			// 
			resources.ApplyResources(this, "$this");
			AutoScaleMode = AutoScaleMode.Font;
			Controls.Add(ButtonCancel);
			Controls.Add(LabelQuery);
			Controls.Add(LabelMessage);
			Controls.Add(ProgressBarProcess);
			FormBorderStyle = FormBorderStyle.FixedToolWindow;
			MaximizeBox = false;
			MinimizeBox = false;
			Name = "DownloaderForm";
			ResumeLayout(false);
			PerformLayout();
		}

		private Label _LabelMessage;

		internal virtual Label LabelMessage
		{
			get
			{
				return _LabelMessage;
			}

			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_LabelMessage = value;
			}
		}

		private ProgressBar _ProgressBarProcess;

		internal virtual ProgressBar ProgressBarProcess
		{
			get
			{
				return _ProgressBarProcess;
			}

			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_ProgressBarProcess = value;
			}
		}

		private Label _LabelQuery;

		internal virtual Label LabelQuery
		{
			get
			{
				return _LabelQuery;
			}

			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_LabelQuery = value;
			}
		}

		private Button _ButtonCancel;

		internal virtual Button ButtonCancel
		{
			get
			{
				return _ButtonCancel;
			}

			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				EventHandler ButtonCancel_ClickEventHandler = ButtonCancel_Click;
				var withEventsField__ButtonCancel = _ButtonCancel;
				if (withEventsField__ButtonCancel != null)
				{
					withEventsField__ButtonCancel.Click -= ButtonCancel_ClickEventHandler;
				}

				_ButtonCancel = value;
				withEventsField__ButtonCancel = _ButtonCancel;
				if (withEventsField__ButtonCancel != null)
				{
					withEventsField__ButtonCancel.Click += ButtonCancel_ClickEventHandler;
				}
			}
		}
	}
}
