// Stand-in for DevComponents.Editors.IntegerInput, written from the Group Administrator callers: an integer
// spinner whose Value (set by the user or by code) raises ValueChanged, kept within MinValue..MaxValue.
using System;
using System.ComponentModel;
using System.Windows.Forms;
using DevComponents.DotNetBar;

namespace DevComponents.Editors
{
    /// <summary>
    /// Integer editor built on a NumericUpDown: Value clamps to MinValue..MaxValue, or passes
    /// unclamped while MinValue exceeds MaxValue. ValueChanged fires only when the stored value
    /// changes, and the spinner is updated with syncing set so its own ValueChanged does not write
    /// back.
    /// </summary>
    public class IntegerInput : Control, ISupportInitialize
    {
        private readonly NumericUpDown spinner = new NumericUpDown();
        private int value;
        private int minValue = int.MinValue;
        private int maxValue = int.MaxValue;
        private bool syncing;

        public IntegerInput()
        {
            BackgroundStyle = new ElementStyle();
            spinner.Dock = DockStyle.Fill;
            spinner.Minimum = minValue;
            spinner.Maximum = maxValue;
            spinner.Value = 0;
            spinner.ValueChanged += delegate { if (!syncing) Value = (int)spinner.Value; };
            Controls.Add(spinner);
        }

        public ElementStyle BackgroundStyle { get; private set; }
        public bool AutoOverwrite { get; set; }

        public bool ShowUpDown
        {
            get { return spinner.Visible; }
            set { spinner.Visible = value; }
        }

        public int Increment
        {
            get { return (int)spinner.Increment; }
            set { spinner.Increment = value; }
        }

        public int MinValue
        {
            get { return minValue; }
            set { minValue = value; ApplyRange(); }
        }

        public int MaxValue
        {
            get { return maxValue; }
            set { maxValue = value; ApplyRange(); }
        }

        public int Value
        {
            get { return value; }
            set
            {
                int v = Clamp(value);
                if (v == this.value) return;
                this.value = v;
                Sync();
                EventHandler h = ValueChanged;
                if (h != null) h(this, EventArgs.Empty);
            }
        }

        public event EventHandler ValueChanged;

        private int Clamp(int v)
        {
            if (minValue > maxValue) return v;
            return Math.Min(Math.Max(v, minValue), maxValue);
        }

        private void ApplyRange()
        {
            syncing = true;
            try
            {
                spinner.Minimum = Math.Min(minValue, maxValue);
                spinner.Maximum = Math.Max(minValue, maxValue);
            }
            finally { syncing = false; }
            Value = value;
            Sync();
        }

        private void Sync()
        {
            syncing = true;
            try
            {
                decimal d = value;
                if (d < spinner.Minimum) d = spinner.Minimum;
                if (d > spinner.Maximum) d = spinner.Maximum;
                spinner.Value = d;
            }
            finally { syncing = false; }
        }

        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { }
    }
}
