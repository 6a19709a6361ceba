namespace RenmeLix.AnalysisUI
{
    /// <summary>
    /// Topic numbers of the help pages the windows of this library open.
    /// </summary>
    public enum VIZHTML
    {
        HELP_ANALYSIS_DLFROMCOMPDB = 601,
        HELP_ANALYSIS_DLESRIDATA = 602,
        HELP_ANALYSIS_CVDATACENTERDOWNLOAD = 603
    }

    public enum CVHelpPage
    {
        WhatAreAssumptions = 611,
        AssumptionsScreen = 612
    }

    public static class CVHelpTopic
    {
        public const int LAYER_MANAGER = 621;
    }
}
