// Stand-in for IntegralUI's Controls (CheckBox, ProgressBar) and their styles: see Common.cs.
using System.ComponentModel;
using System.Drawing;
using S = LidorSystems.IntegralUI.Style;
using KS = LidorSystems.IntegralUI.Controls.Style;

namespace LidorSystems.IntegralUI.Controls
{
    public enum CommandButtonVisibility { Default, Hide }

    public class CheckBox : System.Windows.Forms.CheckBox, ISupportInitialize
    {
        /// <summary>
        /// These style properties on CheckBox and ProgressBar are only stored. Drawing stays that
        /// of the Windows Forms base control, whereas IntegralUI paints with these styles.
        /// </summary>
        public KS.CheckBoxButtonStyle CheckButtonStyle { get; set; }
        public S.ControlColorStyle ColorStyle { get; set; }
        public S.ControlFormatStyle FormatStyle { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class ProgressBar : System.Windows.Forms.ProgressBar, ISupportInitialize
    {
        public KS.ProgressBarColorStyle ColorStyle { get; set; }
        public S.ControlFormatStyle FormatStyle { get; set; }
        public S.VisualStyle VisualStyle { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace LidorSystems.IntegralUI.Controls.Style
{
    using S = LidorSystems.IntegralUI.Style;

    public class CheckBoxButtonStyle
    {
        public Size ButtonSize { get; set; }
    }

    public class CommandButtonFormatStyle
    {
        public Size ContentSize { get; set; }
        public int Spacing { get; set; }
        public CommandButtonVisibility Visibility { get; set; }
    }

    public class ProgressBarColorStyle
    {
        public Color BorderColor { get; set; }
        public Color ProgressColor { get; set; }
        public Color ProgressFadeColor { get; set; }
        public S.FillStyle FillStyle { get; set; }
    }

    public class ToolTipStyle
    {
        public Color BackFadeColor { get; set; }
        public Font Font { get; set; }
        public int InitialDelay { get; set; }
    }
}
