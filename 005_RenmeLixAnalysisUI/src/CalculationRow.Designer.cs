using System;
using System.Drawing;
using System.Windows.Forms;
using RenmeLix.Utility;

namespace RenmeLix.AnalysisUI
{
	/// <summary>
	/// The row's construction and layout: the operator, the kind of value (attribute, assumption
	/// or a typed value, in that order, as SetCalculation expects) and the value.
	/// </summary>
	public partial class CalculationRow
	{
		public CalculationRow(RenmeLix.Analysis.ICVAnalysis analysis)
		{
			_Analysis = analysis;
			_bAttributes = true;
			_iAttribute = 0;
			_bAssumptions = true;
			_iAssumption = 1;
			_bIndicators = false;
			_iIndicator = -1;
			InitializeComponent();
			if (_Analysis != null)
				_Analysis.ComponentAdded += new RenmeLix.Analysis.ComponentAddedEventHandler(_AnalysisEvents_ElementAdded);
			this.Disposed += new EventHandler(CalculationRow_Disposed);
		}

		private void CalculationRow_Disposed(object sender, EventArgs e)
		{
			if (_Analysis != null)
				_Analysis.ComponentAdded -= new RenmeLix.Analysis.ComponentAddedEventHandler(_AnalysisEvents_ElementAdded);
			_TextTimer.Dispose();
		}

		private void InitializeComponent()
		{
			this.cboOperator = new ComboBox();
			this.cboValueType = new ComboBox();
			this.cboValue = new ComboBox();
			this._TextTimer = new Timer();
			this.SuspendLayout();

			this.cboOperator.DropDownStyle = ComboBoxStyle.DropDownList;
			this.cboOperator.Items.AddRange(new object[] { "+", "-", "*", "/" });
			this.cboOperator.Location = new Point(4, 4);
			this.cboOperator.Name = "cboOperator";
			this.cboOperator.Size = new Size(40, 21);
			this.cboOperator.SelectedIndexChanged += new EventHandler(this.cboOperator_SelectedIndexChanged);

			this.cboValueType.DropDownStyle = ComboBoxStyle.DropDownList;
			this.cboValueType.Items.AddRange(new object[] {
				CVResourceLoader.LoadString("str_attribute"),
				CVResourceLoader.LoadString("str_assumption"),
				CVResourceLoader.LoadString("str_value") });
			this.cboValueType.Location = new Point(48, 4);
			this.cboValueType.Name = "cboValueType";
			this.cboValueType.Size = new Size(100, 21);
			this.cboValueType.SelectedIndexChanged += new EventHandler(this.cboValueType_SelectedIndexChanged);

			this.cboValue.Location = new Point(152, 4);
			this.cboValue.Name = "cboValue";
			this.cboValue.Size = new Size(150, 21);
			this.cboValue.SelectionChangeCommitted += new EventHandler(this.cboValue_SelectionChangeCommitted);
			this.cboValue.SelectedIndexChanged += new EventHandler(this.cboValue_SelectedIndexChanged);
			this.cboValue.TextChanged += new EventHandler(this.cboValue_TextChanged);

			this._TextTimer.Interval = 100;
			this._TextTimer.Tick += new EventHandler(this._TextTimer_Tick);

			this.BackColor = Color.LightGray;
			this.Controls.Add(this.cboOperator);
			this.Controls.Add(this.cboValueType);
			this.Controls.Add(this.cboValue);
			this.Name = "CalculationRow";
			this.Size = new Size(320, 29);
			this.ResumeLayout(false);
		}
	}
}
