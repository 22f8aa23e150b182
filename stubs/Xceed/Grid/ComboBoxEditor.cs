// Stand-in for Xceed.Grid.Editors.ComboBoxEditor, written from the callers in GroupAdministrator:
// the editor a combo column uses; it takes its items and free-text rule from a WinComboBox template.
using Xceed.Editors;

namespace Xceed.Grid.Editors
{
    public class ComboBoxEditor
    {
        readonly WinComboBox template;

        public ComboBoxEditor()
            : this(new WinComboBox())
        {
        }

        public ComboBoxEditor(WinComboBox template)
        {
            this.template = template ?? new WinComboBox();
        }

        internal WinComboBox Template
        {
            get { return template; }
        }
    }
}
