using System;
using RenmeLix.Analysis;

namespace RenmeLix.AnalysisUI
{
    /// <summary>
    /// Whether an edit dialog creates a new component or changes an existing one.
    /// DataItem edits a copy held by a caller (for example a wizard) without touching the analysis.
    /// </summary>
    public enum EditElementMode
    {
        NewElement,
        EditElement,
        DataItem
    }

    /// <summary>
    /// How an assumption control shows its value.
    /// </summary>
    public enum AssumptionControlMode
    {
        Slider,
        Combo,
        Radio,
        Label
    }

    /// <summary>
    /// Where the Sequencer starts the user.
    /// </summary>
    public enum CVUserEntryPoint
    {
        WelcomeScreen,
        NewAnalysisWizard,
        SaveAnalysisAs
    }

    /// <summary>
    /// How a where condition joins the one before it.
    /// </summary>
    public enum WhereConditionLinkage
    {
        None,
        And,
        Or
    }

    /// <summary>
    /// The comparison of an alert condition; Blank marks an unused second condition.
    /// </summary>
    public enum AlertOperator
    {
        Blank,
        Equal,
        NotEqual,
        Greater,
        GreaterEqual,
        Less,
        LessEqual
    }

    /// <summary>
    /// The arithmetic operator of a calculation row.
    /// </summary>
    public enum ecv_CalculationOperator
    {
        None,
        Add,
        Subtract,
        Multiply,
        Divide
    }

    /// <summary>
    /// Which column of the assumptions grid a filter applies to.
    /// </summary>
    public enum CVGridControlAssumptionColumn
    {
        Name = 0,
        Category = 1,
        Values = 2,
        FixedVariable = 3
    }

    /// <summary>
    /// Results of the BasicUI message box buttons used for confirmations (its Display returns an int).
    /// </summary>
    public static class ConfirmationDialogResult
    {
        public const int Yes = 1;
        public const int No = 2;
    }

    public delegate void CVChartOptionClickedEventHandler(object sender, CVChartOptionsEventArgs e);
    public delegate void SelectedItemEventHandler(Guid selectedItemID);
    public delegate void ChartTypeChangedEventHandler(ecv_ChartType selectedType);

    /// <summary>
    /// Shows the information window of a single chart.
    /// </summary>
    public interface ICVChartInfoController
    {
        ICVChart Chart { get; set; }
        void ShowChartInfo(ICVChart chart);
    }

    /// <summary>
    /// Shows the information window of a collection of charts.
    /// </summary>
    public interface ICVChartCollectionInfoController
    {
        System.Collections.ICollection Charts { get; set; }
    }

    /// <summary>
    /// The characteristics shared by a collection of charts.
    /// </summary>
    public interface ICVChartCollectionMembers
    {
    }
}
