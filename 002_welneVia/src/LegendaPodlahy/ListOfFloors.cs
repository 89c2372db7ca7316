using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using Autodesk.Revit.DB;

namespace LegendaPodlahy
{
	/// <summary>
	/// Lists the floor and roof types that CreateLegend fills in; the rows selected when Generate
	/// is pressed become selectedFloors, and createLegend builds their samples.
	/// </summary>
	public partial class ListOfFloors : System.Windows.Forms.Form
	{
		public Document document;

		/// <summary>
		/// Type ids of the selected rows, in grid order.
		/// </summary>
		public List<int> selectedFloors = new List<int>();

		public event EventHandler createLegend;

		public ListOfFloors()
		{
			InitializeComponent();
			Text = WelneVia.Application.LocalizationManager.GetString("Legenda podlahy DialogHeadLine", WelneVia.Application.currentCulture);
			btnGenerate.Text = WelneVia.Application.LocalizationManager.GetString("Legenda podlahy form5", WelneVia.Application.currentCulture);
			for (int i = 1; i <= 10; i++)
			{
				cbRadky.Items.Add(i.ToString());
				cbSloupce.Items.Add(i.ToString());
			}
			cbRadky.SelectedIndex = 4;
			cbSloupce.SelectedIndex = 2;
		}

		private void btnGenerate_Click(object sender, EventArgs e)
		{
			selectedFloors.Clear();
			foreach (DataGridViewRow row in dataGridView.Rows)
			{
				if (row.Selected)
				{
					selectedFloors.Add(int.Parse(((DataRowView)row.DataBoundItem)["floorID"].ToString()));
				}
			}
			if (selectedFloors.Count == 0)
			{
				return;
			}
			createLegend?.Invoke(this, EventArgs.Empty);
			Close();
		}
	}
}
