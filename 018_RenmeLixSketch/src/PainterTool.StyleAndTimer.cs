using System;

namespace RenmeLix.Sketch
{
    public partial class PainterTool
    {
        /// <summary>The style being painted, taken from CurrentStyle when a stroke starts.</summary>
        private Style _style;

        /// <summary>
        /// Runs once after the tool is deactivated: a stroke still open is closed and the highlights
        /// are cleared.
        /// </summary>
        private void _timer_Tick(object sender, EventArgs e)
        {
            _timer.Stop();
            _timer.Enabled = false;
            ForceStopEditing();
            if (_mxDoc != null)
                ClearHighlights(null);
        }
    }
}
