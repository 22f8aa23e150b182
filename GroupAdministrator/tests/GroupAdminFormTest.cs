using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.ExceptionServices;
using System.Threading;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using FlexReport.TestSupport;
using Group_Administrator;
using Xceed.Grid;
using Xunit;

namespace GroupAdministrator.Tests
{
    /// <summary>Drives frmGroupAdmin as the user does, on a shown form on its own UI thread, against a fresh
    /// database on the SQL Server stand-in (the AppDomain's config file points DatabaseFactory at it).</summary>
    public abstract class GroupAdminFormTest : IClassFixture<StandInFixture>, IDisposable
    {
        private readonly SqlStandIn sql;
        private readonly string configFile = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile;
        private readonly string savedConfig;
        private readonly string db = "ga" + Guid.NewGuid().ToString("N").Substring(0, 12);

        protected frmGroupAdmin form;
        /// <summary>The texts of the message boxes shown, in order.</summary>
        protected readonly List<string> messages = new List<string>();
        /// <summary>Answers the Yes/No message boxes.</summary>
        protected Func<string, DialogResult> answer = text => DialogResult.Yes;

        protected GroupAdminFormTest(StandInFixture fixture)
        {
            sql = fixture.Sql;
            savedConfig = File.Exists(configFile) ? File.ReadAllText(configFile) : null;
            sql.WriteSuiteConfig(configFile, db);
        }

        public void Dispose()
        {
            if (savedConfig != null) File.WriteAllText(configFile, savedConfig); else File.Delete(configFile);
        }

        protected GridControl Grid { get { return Field<GridControl>("gridGroupAdmin"); } }

        /// <summary>Runs the body on a UI thread with the form shown; message boxes are answered by
        /// <see cref="answer"/> and their texts collected.</summary>
        protected void OnForm(Action body)
        {
            ExceptionDispatchInfo failure = null;
            var thread = new Thread(() =>
            {
                MessageBoxEx.Answer = (owner, text, caption, buttons, icon, defaultButton) =>
                {
                    messages.Add(text);
                    return buttons == MessageBoxButtons.YesNo ? answer(text) : DialogResult.OK;
                };
                try
                {
                    form = new frmGroupAdmin();
                    form.Show();
                    Application.DoEvents();
                    body();
                }
                catch (Exception ex)
                {
                    failure = ExceptionDispatchInfo.Capture(ex);
                    Console.Error.WriteLine("messages shown: " + string.Join(" / ", messages));
                }
                finally
                {
                    answer = text => DialogResult.No;
                    if (form != null && !form.IsDisposed) { form.Close(); form.Dispose(); }
                    MessageBoxEx.Answer = null;
                }
            });
            thread.SetApartmentState(ApartmentState.STA);
            thread.Start();
            thread.Join();
            if (failure != null) failure.Throw();
        }

        protected T Field<T>(string name)
        {
            return (T)typeof(frmGroupAdmin).GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(form);
        }

        /// <summary>Selects a ribbon tab, as clicking its header does.</summary>
        protected void Tab(string tab)
        {
            Field<RibbonTabItem>(tab).Checked = true;
            Application.DoEvents();
        }

        protected void Click(string buttonItem)
        {
            Field<ButtonItem>(buttonItem).PerformClick();
            Application.DoEvents();
        }

        protected void Press(string buttonX)
        {
            Field<ButtonX>(buttonX).PerformClick();
            Application.DoEvents();
        }

        protected void Save() { Press("btnSave"); }

        /// <summary>Types the values into the grid's insertion row and commits it, as the user does.</summary>
        protected void Type(params (string field, string value)[] values)
        {
            InsertionRow row = Field<InsertionRow>("insertionRow");
            row.BeginEdit();
            foreach (var v in values)
            {
                Grid.CurrentCell = row.Cells[v.field];
                row.Cells[v.field].Value = v.value;
            }
            row.EndEdit();
        }

        /// <summary>Changes a data row's cell, as the user does in the grid.</summary>
        protected void Edit(int row, string field, string value)
        {
            Cell cell = Grid.DataRows[row].Cells[field];
            Grid.CurrentCell = null;   // leaves the cell the view opened its editor on, as a click elsewhere does
            Grid.CurrentCell = cell;
            cell.Value = value;
        }

        protected void Select(params int[] rows)
        {
            foreach (int i in rows) Grid.DataRows[i].IsSelected = true;
        }

        /// <summary>The index in DataRows of the row whose fields, joined by '|', read as given.</summary>
        protected int RowOf(string joined, params string[] fields)
        {
            return Grid.DataRows.Cast<Xceed.Grid.DataRow>().ToList().FindIndex(
                r => string.Join("|", fields.Select(f => Convert.ToString(r.Cells[f].Value))) == joined);
        }

        /// <summary>Selects list box items by their text.</summary>
        protected void Pick(string listBox, params string[] items)
        {
            ListBox box = Field<ListBox>(listBox);
            foreach (string item in items) box.SetSelected(box.Items.IndexOf(item), true);
        }

        /// <summary>Clicks a "Read from Options File" button and answers its file dialog with a file holding
        /// the given text. The dialog is Mono's managed file dialog (a modal form): its file name box is
        /// filled and its Open button pressed, as the user does.</summary>
        protected void ReadOptionsFile(string buttonItem, string text)
        {
            string path = Path.Combine(Path.GetTempPath(), "ga" + Guid.NewGuid().ToString("N") + ".OPT");
            File.WriteAllText(path, text);
            var timer = new System.Windows.Forms.Timer { Interval = 100 };
            timer.Tick += (s, e) =>
            {
                Form dialog = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Modal && f != form);
                if (dialog == null) return;
                timer.Stop();
                dialog.Controls.OfType<ComboBox>().First(c => c.GetType() == typeof(ComboBox) && c.Text != "OPT files").Text = path;
                dialog.Controls.OfType<Button>().First(b => b.Text == "Open").PerformClick();
            };
            timer.Start();
            try { Click(buttonItem); }
            finally { timer.Dispose(); File.Delete(path); }
        }

        /// <summary>The grid's data rows, each as the fields' values (or NullText) joined by '|', sorted.</summary>
        protected List<string> GridRows(params string[] fields)
        {
            return Grid.DataRows.Cast<Xceed.Grid.DataRow>()
                .Select(r => string.Join("|", fields.Select(f => Convert.ToString(r.Cells[f].Value ?? r.Cells[f].NullText))))
                .OrderBy(s => s, StringComparer.Ordinal).ToList();
        }

        protected void Exec(string text, params object[] values) { sql.Exec(db, text, values); }

        /// <summary>The rows of a query, each as its columns joined by '|', sorted.</summary>
        protected List<string> Rows(string query) { return sql.Rows(db, query); }
    }
}
