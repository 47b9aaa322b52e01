/*
 * Lists macro entries from VBAMacrosSheet in a grid with a checkbox per row, and runs each ticked
 * one through the Excel application object while a progress bar advances. Load fills the grid and
 * restores column widths, form size and position from settings, and closing writes them back. Each
 * tick change reaches EnableRun, which recounts ticked rows, updates the count label and enables
 * Run only when at least one row is ticked. Control texts follow the static LanguageChanged event,
 * which the form subscribes to on construction and leaves on dispose.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace DownloaderXLLibrary
{
	[DesignerGenerated()]
	public partial class CustomUpdateForm : Form
	{
		/// <summary>
		/// The Load, FormClosing and Disposed handlers are attached before InitializeComponent. The
		/// static LanguageChanged subscription keeps this form reachable until Disposed removes it.
		/// </summary>
		public CustomUpdateForm()
		{
			this.Disposed += new System.EventHandler(this.CustomUpdateForm_Disposed);
			this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.CustomUpdateForm_FormClosing);
			this.Load += new System.EventHandler(this.CustomUpdateForm_Load);
			this.InitializeComponent();
			MlRuntime.MlRuntime.LanguageChanged += new MlRuntime.MlRuntime.LanguageChangedEventHandler(this.ml_UpdateControls);
		}

		private void CustomUpdateForm_Disposed(object sender, EventArgs e)
		{
			// A new delegate removes the earlier one because delegates with the same target and
			// method compare equal.
			MlRuntime.MlRuntime.LanguageChanged -= new MlRuntime.MlRuntime.LanguageChangedEventHandler(this.ml_UpdateControls);
		}
		
		private void CustomUpdateForm_FormClosing(object sender, FormClosingEventArgs e)
		{
			this.SaveAppSettings();
		}
		
		private void CustomUpdateForm_Load(object sender, EventArgs e)
		{
			this.LoadAppSettings();
		}
		
		/// <summary>
		/// Each entry must split on ';' into exactly two parts. The first part goes to Column2 and
		/// the second to Column3, which is what Run executes. For example, "Update;Module1.Update"
		/// adds one unticked row, while "a;b;c" yields three parts and adds nothing. A null list
		/// leaves the grid empty.
		/// </summary>
		private void LoadAppSettings()
		{
			VBAMacrosSheet vbamacrosSheet = new VBAMacrosSheet();
			List<string> list = vbamacrosSheet.RerurnListMacrosNameOnBook();
			DataGridView dataGridViewMacros = this.DataGridViewMacros;
			dataGridViewMacros.Rows.Clear();
			if (list != null)
			{
				foreach (string entry in list)
				{
					string[] parts = entry.Split(new char[]
					{
						';'
					});
					int partIndex = 0;
					if (parts.Length == 2)
					{
						dataGridViewMacros.Rows.Add();
						int index = dataGridViewMacros.Rows.Count - 1;
						dataGridViewMacros["Column1", index].Value = false;
						for (int i = 0; i < parts.Length; i = checked(i + 1))
						{
							string part = parts[i];
							if (partIndex == 0)
							{
								dataGridViewMacros["Column2", index].Value = part;
							}
							else
							{
								dataGridViewMacros["Column3", index].Value = part;
							}
							partIndex++;
						}
					}
				}
			}
			this.LoadSizeColumnsDataGridViewMacros();
            global::DownloaderXLLibrary.My.MySettings mySettingsProperty = global::DownloaderXLLibrary.My.MySettingsProperty.Settings;
            Size customUpdateFormSize = mySettingsProperty.CustomUpdateFormSize;
            Point customUpdateFormPostion = mySettingsProperty.CustomUpdateFormPostion;
            this.Size = customUpdateFormSize;
			this.Location = customUpdateFormPostion;
			// Called after the rows are filled so the label and buttons match them. With zero
			// rows, both Run and Check All end up disabled.
			this.EnableRun();
			this.EnableCheckUncheckAll();
		}
		
		private void LoadSizeColumnsDataGridViewMacros()
		{
			int column1Width = DownloaderXLLibrary.My.MySettingsProperty.Settings.Column1Width;
			int column2Width = DownloaderXLLibrary.My.MySettingsProperty.Settings.Column2Width;
			int column3Width = DownloaderXLLibrary.My.MySettingsProperty.Settings.Column3Width;
		
			this.DataGridViewMacros.Columns["Column1"].Width = column1Width;
			this.DataGridViewMacros.Columns["Column2"].Width = column2Width;
			this.DataGridViewMacros.Columns["Column3"].Width = column3Width;
		}
		
		private void saveSizeColumnsDataGridViewMacros()
		{
			// Only the column count is checked. If a column named "Column1" to "Column3" were
			// missing, the name lookup would give null and reading Width would throw.
			if (this.DataGridViewMacros.Columns.Count > 0)
			{
			DownloaderXLLibrary.My.MySettingsProperty.Settings.Column1Width = this.DataGridViewMacros.Columns["Column1"].Width;
			DownloaderXLLibrary.My.MySettingsProperty.Settings.Column2Width = this.DataGridViewMacros.Columns["Column2"].Width;
			DownloaderXLLibrary.My.MySettingsProperty.Settings.Column3Width = this.DataGridViewMacros.Columns["Column3"].Width;
			}
		
		}
		private void SaveAppSettings()
		{
			this.saveSizeColumnsDataGridViewMacros();
            global::DownloaderXLLibrary.My.MySettings mySettingsProperty = global::DownloaderXLLibrary.My.MySettingsProperty.Settings;
            mySettingsProperty.CustomUpdateFormSize = this.Size;
            mySettingsProperty.CustomUpdateFormPostion = this.Location;
            // Without Save, the new size, position and widths last only for the current session.
            mySettingsProperty.Save();
		}
		
		private void ButtonCheckUncheck_Click(object sender, EventArgs e)
		{
			// The button's current text chooses the direction. If it matches the localized "Check
			// All", every row is ticked and the button is relabelled. Any other text unticks every
			// row.
			if (Operators.CompareString(this.ButtonCheckUncheck.Text, MLString.ml_string(94, "Check All"), false) == 0)
			{
				bool myCheck = true;
				this.CheckUncheckAll(ref myCheck);
				this.ButtonCheckUncheck.Text = MLString.ml_string(159, "Unсheck All");
				return;
			}
			else
			{
				bool myCheck = false;
				this.CheckUncheckAll(ref myCheck);
				this.ButtonCheckUncheck.Text = MLString.ml_string(94, "Check All");
				return;
			}
		}
		
		/// <summary>
		/// Writes the same value into every row's checkbox cell, then recounts through EnableRun.
		/// </summary>
		private void CheckUncheckAll(ref bool myCheck)
		{
			DataGridView dataGridViewMacros = this.DataGridViewMacros;
			int lastRow = checked(dataGridViewMacros.Rows.Count - 1);
			for (int i = 0; i <= lastRow; i = checked(i + 1))
			{
				dataGridViewMacros["Column1", i].Value = myCheck;
			}
			this.EnableRun();
		}
		
		private void EnableRun()
		{
			bool enabled = false;
			int checkedCount = 0;
			DataGridView dataGridViewMacros = this.DataGridViewMacros;
			int lastRow = checked(dataGridViewMacros.Rows.Count - 1);
			for (int i = 0; i <= lastRow; i = checked(i + 1))
			{
				// Cells hold boxed booleans. A null value does not equal true, so only rows
				// explicitly ticked are counted. For example, 2 ticked of 5 rows gives "Quantity:
				// 2 of 5".
				if (Operators.ConditionalCompareObjectEqual(dataGridViewMacros["Column1", i].Value, true, false))
				{
					enabled = true;
					checkedCount = checked(checkedCount + 1);
				}
			}
			this.LabelCountOf.Text = MLString.ml_string(160, "Quantity: ") + Conversions.ToString(checkedCount) + MLString.ml_string(152, " of ") + Conversions.ToString(dataGridViewMacros.Rows.Count);
			this.ButtonRun.Enabled = enabled;
		}
		
		private void EnableCheckUncheckAll()
		{
			bool enabled = false;
			if (this.DataGridViewMacros.Rows.Count > 0)
			{
				enabled = true;
			}
			this.ButtonCheckUncheck.Enabled = enabled;
		}
		
		private void ButtonRun_Click(object sender, EventArgs e)
		{
			// Any overflow throws inside the try and ends up in the message box below.
			checked
			{
				try
				{
					int num = 0;
					DataGridView dataGridViewMacros = this.DataGridViewMacros;
					int num2 = dataGridViewMacros.Rows.Count - 1;
					for (int i = 0; i <= num2; i++)
					{
						if (Operators.ConditionalCompareObjectEqual(dataGridViewMacros["Column1", i].Value, true, false))
						{
							num++;
						}
					}
					// In the free mode, more than 3 ticked rows runs nothing and only shows the
					// free-version form.
					if (num > 3 & DownloaderXLManager.FreeProgram)
					{
						DownloaderXLManager.ViewFreeForm(DownloaderXLManager.textMaxTickerCountFreeMessage);
					}
					else
					{
						DownloaderXLManager.LocationDownloaderForm = new Point(this.Location.X, this.Location.Y + 150);
						int num3 = 0;
						int num4 = 0;
						int num5 = 0;
						num = dataGridViewMacros.Rows.Count - 1;
						for (int i = 0; i <= num; i++)
						{
							if (Operators.ConditionalCompareObjectEqual(dataGridViewMacros["Column1", i].Value, true, false))
							{
								num5++;
							}
						}
						// Each macro moves the bar twice, once before Run and once after. With 3
						// ticked rows, the maximum is 6 and the last step reaches exactly 6.
						num3 = 2 * num5;
						ProgressBar progressBarProcess = this.ProgressBarProcess;
						progressBarProcess.Minimum = 0;
						progressBarProcess.Maximum = num3;
						string cmdMacros = null;
						DataGridView dataGridViewMacros2 = this.DataGridViewMacros;
						int num6 = dataGridViewMacros2.Rows.Count - 1;
						for (int i = 0; i <= num6; i++)
						{
							// Cleared before and after every row, ticked or not.
							DownloaderXLManager.scorerRunMacros = 0;
							if (Operators.ConditionalCompareObjectEqual(dataGridViewMacros2["Column1", i].Value, true, false))
							{
								cmdMacros = Conversions.ToString(dataGridViewMacros2["Column3", i].Value);
								num4++;
								this.ProgressBarProcess.Value = num4;
								// Application.Run takes the macro name plus 30 optional arguments.
								// Passing Missing.Value for all of them supplies none.
								Missing value = Missing.Value;
								((Microsoft.Office.Interop.Excel._Application)MyExcelProperties.MyExcel.Application).Run(cmdMacros,
									value, value, value, value, value, value, value, value, value, value,
									value, value, value, value, value, value, value, value, value, value,
									value, value, value, value, value, value, value, value, value, value);
								num4++;
								this.ProgressBarProcess.Value = num4;
							}
							DownloaderXLManager.scorerRunMacros = 0;
						}
						Interaction.MsgBox(DownloaderXLManager.textEndProcess, MsgBoxStyle.Information, "DownloaderXL Package");
					}
				}
				catch (Exception projectError)
				{
			         // An exception from any macro stops the remaining rows. The progress bar
			         // keeps the value it had reached.
			         global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(projectError);
					Interaction.MsgBox(projectError.Message, MsgBoxStyle.Critical, "DownloaderXL Package");
					ProjectData.ClearProjectError();
				}
			}
		}
		protected virtual void ml_UpdateControls()
		{
			this.Text = MLString.ml_string(92, "Custom Update");
			this.ButtonCheckUncheck.Text = MLString.ml_string(94, "Check All");
			this.ButtonRun.Text = MLString.ml_string(93, "Run");
			// The label shows this placeholder count until the next EnableRun call replaces it
			// with real numbers.
			this.LabelCountOf.Text = MLString.ml_string(95, "Quantity: 1 of 4");
		}
		
		private void DataGridViewMacros_CellValueChanged(object sender, DataGridViewCellEventArgs e)
		{
			// Forces a repaint of the grid before the count and the Run button are refreshed.
			this.DataGridViewMacros.Invalidate();
			this.EnableRun();
		}
		
		private void DataGridViewMacros_CurrentCellDirtyStateChanged(object sender, EventArgs e)
		{
			// A clicked checkbox cell stays dirty until focus leaves it. Committing at once makes
			// CellValueChanged fire on each click, so the count and the Run button update
			// immediately.
			if (this.DataGridViewMacros.IsCurrentCellDirty)
			{
				this.DataGridViewMacros.CommitEdit(DataGridViewDataErrorContexts.Commit);
			}
		}
	}
}
