/*
 * Builds a form for the selected text. The constructor reads the selection once and looks for a
 * case-insensitive match in the enterprise dictionary. It then lays out one row per supported
 * language, and each row's text box is named by its language label. Choosing the original language
 * disables that language's box, so Save sends only the enabled, non-blank boxes as translations.
 * Save keeps the Id and Text of an entry found at construction. The form closes with OK only when
 * the service call succeeds; otherwise it stays open after a message.
 */
using Microsoft.Office.Interop.PowerPoint;
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace Translation.Dialog
{
    /// <summary>
    /// Adds the selected text to the enterprise dictionary, or edits its entry when it has one: its
    /// original language and a translation for each other supported language, stored by label.
    /// </summary>
    public class DictionaryDialog : Form
    {
        private readonly TranslateDictService _service = new TranslateDictService();
        private readonly TranslationDict _existing;
        private readonly string _text;
        private readonly TranslateDefinition[] _languages = TranslateService.GetAllSupportedLanguages();
        private readonly ComboBox _original = new ComboBox { Name = "original", DropDownStyle = ComboBoxStyle.DropDownList, Location = new Point(120, 42), Width = 170 };
        private readonly TextBox[] _translations;

        public DictionaryDialog(Application app)
        {
            // A missing selection gives an empty string rather than null, so the Equals call below
            // always has a receiver.
            _text = new ActivePresentation(app).GetSelectedTextRange()?.Text ?? string.Empty;
            // Case is ignored, so selecting TABLE finds an entry saved as table. A null dictionary
            // leaves _existing null, so the form opens in add mode.
            _existing = _service.EnterpriseDictionary?.SingleOrDefault(di => _text.Equals(di.Text, StringComparison.InvariantCultureIgnoreCase));

            Text = _existing == null ? "Add to dictionary" : "Edit dictionary entry";
            // The height grows 30 pixels per language; with nine languages it is 110 + 30 × 9 =
            // 380.
            ClientSize = new Size(300, 110 + 30 * _languages.Length);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            Controls.Add(new Label { Text = "Text", Location = new Point(12, 15), AutoSize = true });
            Controls.Add(new TextBox { Name = "text", Text = _text, ReadOnly = true, Location = new Point(120, 12), Width = 170 });
            Controls.Add(new Label { Text = "Original language", Location = new Point(12, 45), AutoSize = true });
            Controls.Add(_original);
            // Each box's Name is its language label. Save copies that Name into the translation's
            // Language, and the prefill matches existing translations by the same label.
            _translations = _languages.Select((language, i) =>
            {
                Controls.Add(new Label { Text = language.LanguageLabel, Location = new Point(12, 75 + 30 * i), AutoSize = true });
                TextBox box = new TextBox
                {
                    Name = language.LanguageLabel,
                    Location = new Point(120, 72 + 30 * i),
                    Width = 170,
                    Text = _existing?.Translations.FirstOrDefault(t => t.Language == language.LanguageLabel)?.Text
                };
                Controls.Add(box);
                return box;
            }).ToArray();

            // The handler is attached before the items are added and the index is set, so the
            // first SelectedIndex assignment already disables the original language's box.
            _original.SelectedIndexChanged += (sender, e) =>
            {
                for (int i = 0; i < _translations.Length; i++)
                {
                    _translations[i].Enabled = i != _original.SelectedIndex;
                }
            };
            _original.Items.AddRange(_languages.Select(l => l.LanguageLabel).ToArray());
            // FindIndex gives -1 when there is no entry or its language is not in the list, and
            // Math.Max turns that into 0, the first language.
            _original.SelectedIndex = Math.Max(0, Array.FindIndex(_languages, l => l.LanguageLabel == _existing?.OriginalLanguage));

            Button ok = new Button { Text = "Save", Location = new Point(124, ClientSize.Height - 35) };
            Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(205, ClientSize.Height - 35) };
            // The Save button has no DialogResult, so a failed save leaves the form open for
            // another try.
            ok.Click += (sender, e) => Save();
            Controls.Add(ok);
            Controls.Add(cancel);
            AcceptButton = ok;
            CancelButton = cancel;
        }

        private void Save()
        {
            TranslationDictBase entry = new TranslationDictBase
            {
                Id = _existing?.Id ?? Guid.Empty,
                Text = _existing?.Text ?? _text,
                OriginalLanguage = _languages[_original.SelectedIndex].LanguageLabel,
                Translations = _translations
                    .Where(box => box.Enabled && !string.IsNullOrWhiteSpace(box.Text))
                    .Select(box => new TranslationDictTranslation { Language = box.Name, Text = box.Text, TranslationDictId = _existing?.Id ?? Guid.Empty })
                    .ToList()
            };

            // Edit is called for an entry found at construction and Save for a new one; a new
            // entry carries Guid.Empty as its Id.
            if (_existing == null ? _service.Save(entry) : _service.Edit(entry))
            {
                DialogResult = DialogResult.OK;
                Close();
            }
            else
            {
                MessageBox.Show("Saving failed!");
            }
        }
    }
}
