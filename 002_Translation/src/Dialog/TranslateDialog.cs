/*
 * Fills two drop-downs with the same language labels, defaulting to the first as source and the
 * second as target. It shows character usage when stats are given. Nothing is written to the
 * service until OK: the OK handler copies the chosen definitions, the active presentation's name
 * and the notes choice onto the TranslateService, then closes with OK. Cancel leaves the service
 * untouched.
 */
using Microsoft.Office.Interop.PowerPoint;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace Translation.Dialog
{
    /// <summary>Lets the user choose the languages and the notes, and shows the user's characters.</summary>
    public class TranslateDialog : Form
    {
        private readonly ComboBox _from = new ComboBox { Name = "from", DropDownStyle = ComboBoxStyle.DropDownList, Location = new Point(100, 12), Width = 180 };
        private readonly ComboBox _to = new ComboBox { Name = "to", DropDownStyle = ComboBoxStyle.DropDownList, Location = new Point(100, 42), Width = 180 };
        private readonly CheckBox _notes = new CheckBox { Name = "notes", Text = "Include notes", Location = new Point(100, 72), AutoSize = true };

        public TranslateDialog(List<TranslateDefinition> definitions, UserCharStats userStats, Application app, TranslateService service)
        {
            Text = "Translate presentation";
            ClientSize = new Size(300, 170);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            string[] labels = definitions.Select(d => d.LanguageLabel).ToArray();
            _from.Items.AddRange(labels);
            _to.Items.AddRange(labels);
            // Setting index 1 on the target list requires at least two definitions.
            _from.SelectedIndex = 0;
            _to.SelectedIndex = 1;
            Label stats = new Label
            {
                Name = "stats",
                Location = new Point(12, 100),
                AutoSize = true,
                Text = userStats == null ? string.Empty
                    : $"Used {userStats.UsedChars}, remaining {userStats.RemainingChars} of {userStats.TotalAllowedChars} characters"
            };
            Button ok = new Button { Text = "OK", Location = new Point(124, 135) };
            Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(205, 135) };
            ok.Click += (sender, e) =>
            {
                service.SelectedTranslateFrom = definitions[_from.SelectedIndex];
                service.SelectedTranslateTo = definitions[_to.SelectedIndex];
                // The name is set on the chosen definition object itself, the same object held in
                // definitions, so the name stays on that entry after the dialog closes.
                service.SelectedTranslateTo.PresentationName = new ActivePresentation(app).GetActivePresentation()?.Name;
                service.IncludeNotes = _notes.Checked;
                DialogResult = DialogResult.OK;
                Close();
            };
            Controls.AddRange(new Control[]
            {
                new Label { Text = "From", Location = new Point(12, 15), AutoSize = true }, _from,
                new Label { Text = "To", Location = new Point(12, 45), AutoSize = true }, _to, _notes, stats, ok, cancel
            });
            AcceptButton = ok;
            CancelButton = cancel;
        }
    }
}
